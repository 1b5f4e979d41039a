Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Unallocated Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingUnallocatedTransaction
    End Class
End Namespace
