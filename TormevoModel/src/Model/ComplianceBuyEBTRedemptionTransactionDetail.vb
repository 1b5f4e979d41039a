Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy ebt redemption transaction detail record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyEBTRedemptionTransactionDetail
        Inherits ModelBase

        Public Property EBTRedemptionTransactionDetail As EBTRedemptionTransactionDetail
        Public Property EBTRedemptionTransactionDetailID As Integer?
        Public Property ItemCost As Decimal?
        Public Property ReceiptQuantity As Integer?

    End Class

End Namespace
