Namespace Tormevo.Model

    ''' <summary>
    ''' Communication results: result passed between the view models and the data services.
    ''' </summary>
    Public Class CommunicationResults

    End Class

End Namespace
