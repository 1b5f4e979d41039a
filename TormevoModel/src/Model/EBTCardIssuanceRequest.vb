Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card issuance request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardIssuanceRequest

        Public Property FamilyIdentifier As String

    End Class

End Namespace
