Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Expense revenue category lookup item.
    ''' </summary>
    Public Class ExpenseRevenueCategory
        Inherits LookupBase

    End Class

End Namespace
