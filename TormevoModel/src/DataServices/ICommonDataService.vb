Namespace Tormevo.Model

    ''' <summary>
    ''' Services shared by every module: state agencies, checked-out clinics, server checks and
    ''' uploaded files.
    ''' </summary>
    <ServiceContract()>
    Public Interface ICommonDataService

        ''' <summary>The IDs of the checked-out clinics, comma-separated.</summary>
        <OperationContract()>
        Function GetAllCheckoutedClinicIDs() As String

        ''' <summary>True when the server can open a connection to Server:Port within Timeout milliseconds.</summary>
        <OperationContract()>
        Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean

        ''' <summary>Reads an uploaded text file into FileStream; on failure returns False with ErrorDescription set.</summary>
        <OperationContract()>
        Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean

        <OperationContract()>
        Function GetStateAgencies() As List(Of StateAgency)

        ''' <summary>The messages sent with the Phalcon request of that message control ID.</summary>
        <OperationContract()>
        Function GetPhalconMessages(MessageControlID As String) As List(Of PhalconMessage)

        ' b7: appointments, clinic hours and calendar operations
        ''' <summary>Queues (or updates) the communication; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateToCommunicationQueue(Queue As CommunicationQueue) As Integer

        ''' <summary>Saves the queued communication's outcome with the document that was sent.</summary>
        <OperationContract()>
        Function AddOrUpdateToCommunicationQueueResults(Queue As CommunicationQueue, DocumentXaml As String) As Boolean

        ''' <summary>The template of the communication type for that way of sending (print, email, text...); Nothing when there is none.</summary>
        <OperationContract()>
        Function GetCommunicationTemplate(CommunicationTypeID As Integer, TemplateTypeID As Integer) As CommunicationTemplate

    End Interface

End Namespace
