Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Expense Report record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingExpenseReport
    End Class
End Namespace
