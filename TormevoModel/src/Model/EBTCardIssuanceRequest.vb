Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card issuance request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardIssuanceRequest

    End Class

End Namespace
