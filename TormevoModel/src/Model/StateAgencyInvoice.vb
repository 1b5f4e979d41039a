Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency Invoice record, as the view models read it.
    ''' </summary>
    Public Class StateAgencyInvoice
        Inherits ModelBase

        Public Property LastRedemptionDate As Date
        Public Property IsPaid As Boolean?
        Public Property StateAccountingPreTransactionID As Integer
        Public Property IsEBT As Boolean
        Public Property StateAgencyID As Integer
    End Class
End Namespace
