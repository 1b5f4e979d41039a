Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingTransaction
        Public Property TransactionAmount As Decimal
        Public Property Description As String
        Public Property LevelInfoID As Integer
        Public Property AccountingTransactionId As Integer
        Public Property TransactionDateTime As Date
    End Class
End Namespace
