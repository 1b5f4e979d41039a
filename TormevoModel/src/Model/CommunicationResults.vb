Namespace Tormevo.Model

    ''' <summary>
    ''' Communication results: result passed between the view models and the data services.
    ''' </summary>
    Public Class CommunicationResults

        Public Property AutoDialerResponse As String
        Public Property AutoDialerResponseDate As Date?
        Public Property CommunicationResult As String
        Public Property CommunicationSentDate As Date
        Public Property Content As String
        Public Property SentTo As String

    End Class

End Namespace
