Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption override payment record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionOverridePayment
        Inherits ModelBase

    End Class

End Namespace
