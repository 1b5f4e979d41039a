Namespace Tormevo.Model

    ''' <summary>
    ''' The kind of food instrument an EBT benefit issuance is made for.
    ''' </summary>
    Public Enum FoodInstrumentTypeEnum
        CashValue = 1
        ComplianceBuy = 2
        FMNP = 3
    End Enum

End Namespace
