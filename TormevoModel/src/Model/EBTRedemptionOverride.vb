Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption override record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionOverride
        Inherits ModelBase

    End Class

End Namespace
