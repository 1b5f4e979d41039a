Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the common data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CommonDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICommonDataService)
        Implements Model.ICommonDataService

        Public Sub New()
            MyBase.New("CommonService")
        End Sub

        Public Function GetAllCheckoutedClinicIDs() As String Implements Model.ICommonDataService.GetAllCheckoutedClinicIDs
            Return Service.GetAllCheckoutedClinicIDs()
        End Function

        Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements Model.ICommonDataService.IsServerAvailable
            Return Service.IsServerAvailable(Server, Port, Timeout)
        End Function

        Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements Model.ICommonDataService.ReadAllTextUpload
            Return Service.ReadAllTextUpload(FileName, FileStream, ErrorDescription)
        End Function

        Public Function GetStateAgencies() As List(Of Model.StateAgency) Implements Model.ICommonDataService.GetStateAgencies
            Return Service.GetStateAgencies()
        End Function

        Public Function GetPhalconMessages(MessageControlID As String) As List(Of Model.PhalconMessage) Implements Model.ICommonDataService.GetPhalconMessages
            Return Service.GetPhalconMessages(MessageControlID)
        End Function

        ' b7: appointments, clinic hours and calendar operations
        Public Function AddOrUpdateToCommunicationQueue(Queue As Model.CommunicationQueue) As Integer Implements Model.ICommonDataService.AddOrUpdateToCommunicationQueue
            Return Service.AddOrUpdateToCommunicationQueue(Queue)
        End Function

        Public Function AddOrUpdateToCommunicationQueueResults(Queue As Model.CommunicationQueue, DocumentXaml As String) As Boolean Implements Model.ICommonDataService.AddOrUpdateToCommunicationQueueResults
            Return Service.AddOrUpdateToCommunicationQueueResults(Queue, DocumentXaml)
        End Function

        Public Function GetCommunicationTemplate(CommunicationTypeID As Integer, TemplateTypeID As Integer) As Model.CommunicationTemplate Implements Model.ICommonDataService.GetCommunicationTemplate
            Return Service.GetCommunicationTemplate(CommunicationTypeID, TemplateTypeID)
        End Function

    End Class

End Namespace
