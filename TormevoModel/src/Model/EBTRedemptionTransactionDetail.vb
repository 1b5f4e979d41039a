Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption transaction detail record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionTransactionDetail
        Inherits ModelBase

    End Class

End Namespace
