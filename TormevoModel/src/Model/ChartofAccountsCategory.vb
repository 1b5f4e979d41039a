Namespace Tormevo.Model

    ''' <summary>
    ''' Which side of the chart of accounts an entry goes to.
    ''' </summary>
    Public Enum ChartofAccountsCategory
        Revenue = 1
        Expense = 2
    End Enum

End Namespace
