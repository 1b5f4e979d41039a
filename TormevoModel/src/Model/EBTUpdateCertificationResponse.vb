Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update certification response: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateCertificationResponse

    End Class

End Namespace
