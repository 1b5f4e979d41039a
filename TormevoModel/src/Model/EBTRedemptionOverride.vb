Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption override record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionOverride
        Inherits ModelBase

        Public Property EBTRedemptionTransactionDetailID As Integer

        Public Property FIOverridePaymentReasonID As Integer
    End Class

End Namespace
