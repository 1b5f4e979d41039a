Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Unallocated Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingUnallocatedTransaction
        Public Property TransactionAmount As Decimal
    End Class
End Namespace
