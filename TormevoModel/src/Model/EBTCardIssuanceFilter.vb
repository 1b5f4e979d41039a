Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card issuance filter: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardIssuanceFilter

    End Class

End Namespace
