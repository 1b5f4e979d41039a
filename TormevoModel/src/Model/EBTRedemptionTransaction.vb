Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption transaction record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionTransaction
        Inherits ModelBase

    End Class

End Namespace
