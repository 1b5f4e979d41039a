Namespace Tormevo.Model

    ''' <summary>
    ''' State cost reporting: the expense and revenue categories the chart of accounts rows
    ''' (LevelInfo.ExpenseRevenueCategoryID) and funds are reported under.
    ''' </summary>
    Public Class StateCostReporting

        Public Enum ExpenseandRevenueCategories
            Food = 1
            NSA
            FMFood
            FMAdmin
        End Enum

    End Class

End Namespace
