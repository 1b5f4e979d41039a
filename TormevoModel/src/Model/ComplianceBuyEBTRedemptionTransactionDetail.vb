Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy ebt redemption transaction detail record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyEBTRedemptionTransactionDetail
        Inherits ModelBase

    End Class

End Namespace
