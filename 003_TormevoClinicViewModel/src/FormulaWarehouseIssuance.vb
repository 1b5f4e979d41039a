''' <summary>
''' Issuance of formula from the formula warehouse, as part of the formula wizard.
''' </summary>
Public Class FormulaWarehouseIssuance
    Inherits ViewModelBase
        Public Property OnFormulaIssuedQuantityChanged As Object

        Public Property Formulas As List(Of FormulaWarehouseIssuance.WarehouseFormulaSelectionHelper)
End Class
