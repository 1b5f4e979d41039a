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

        ''' <summary>What became of the queued communication of that ID: when and how it was sent, the dialer's answer and the document sent; Nothing when there is no such communication.</summary>
        Public Shared Function GetCommunicationResultByID(CommunicationQueueID As Integer) As CommunicationResults
            Return DataServicesFactory.GetCommonDataService().GetCommunicationResultByID(CommunicationQueueID)
        End Function

    End Class

End Namespace
