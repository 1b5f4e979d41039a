Namespace Tormevo.Model

    ''' <summary>
    ''' Void reasons passed to FoodIssuance.VoidSelectedFoodInstruments: the two of
    ''' VoidandPrintFISelectionCriteria, and the food instruments voided when formula is returned.
    ''' </summary>
    Public Enum VoidReasonType
        Reprint = VoidandPrintFISelectionCriteria.Reprint
        ToPrintNewFI = VoidandPrintFISelectionCriteria.ToPrintNewFI
        FormulaReturn = 3
    End Enum

End Namespace
