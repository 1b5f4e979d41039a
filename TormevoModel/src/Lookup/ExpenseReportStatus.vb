Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Expense report status lookup item.
    ''' </summary>
    Public Class ExpenseReportStatus
        Inherits LookupBase

    End Class

End Namespace
