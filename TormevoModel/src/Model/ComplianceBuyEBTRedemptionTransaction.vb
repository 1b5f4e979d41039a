Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy ebt redemption transaction record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyEBTRedemptionTransaction
        Inherits ModelBase

        Public Property ComplianceBuyEBTRedemptionTransactionDetails As List(Of ComplianceBuyEBTRedemptionTransactionDetail)
        Public Property EBTRedemptionTransaction As EBTRedemptionTransaction
        Public Property EBTRedemptionTransactionID As Integer?
        Public Property ReceiptTotalAmount As Decimal

    End Class

End Namespace
