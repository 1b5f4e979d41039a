Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy ebt redemption transaction record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyEBTRedemptionTransaction
        Inherits ModelBase

    End Class

End Namespace
