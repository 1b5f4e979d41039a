Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction Transaction record, as the view models read it.
    ''' </summary>
    Public Class SanctionTransaction
        Inherits ModelBase

        Public Property lkSanctionTransactionTypeID As Integer?
        Public Property TransactionDate As Date
        Public Property AdjustmentAmount As Decimal
        Public Property TransactionAmount As Decimal
        Public Property SanctionID As Integer
        Public Property AdjustmentDate As Date
        Public Property IsPayment As Boolean
        Public Property TransactionDeleted As Boolean
        Public Property IsClaimed As Boolean
        Public Property Description As String
    End Class
End Namespace
