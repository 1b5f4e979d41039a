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

        ' b4: stored files of scanned documents and signatures
        ''' <summary>Keeps the file under its name, replacing one of the same name.</summary>
        <OperationContract()>
        Function SaveStoredFile(FileName As String, Content As Byte()) As Boolean

        ''' <summary>The content of the file of that name; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetStoredFile(FileName As String) As Byte()

        ''' <summary>Saves the documents and keeps them as the staff event's document list.</summary>
        <OperationContract()>
        Function SaveStaffEventScannedDocuments(StaffEventID As Integer, Documents As List(Of ScannedDocument)) As Boolean

    End Interface

End Namespace
