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

        ' b1
        ''' <summary>The system-wide settings; a new, empty set when none were saved yet.</summary>
        <OperationContract()>
        Function GetSystemConfiguration() As SystemConfiguration

        ''' <summary>Stores the system-wide settings and returns them as kept.</summary>
        <OperationContract()>
        Function SaveSystemConfiguration(Configuration As SystemConfiguration) As SystemConfiguration

        ''' <summary>The lookup lists the screens fill their choices from.</summary>
        <OperationContract()>
        Function GetConfiguration() As Configuration

        ''' <summary>The clinic of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetClinic(ClinicID As Integer) As Clinic

        <OperationContract()>
        Function GetClinics() As List(Of Clinic)

        <OperationContract()>
        Function GetLocalAgencies() As List(Of LocalAgency)

        ''' <summary>The active users holding a role in that clinic.</summary>
        <OperationContract()>
        Function GetActiveAppUsersByClinicID(ClinicID As Integer) As List(Of AppUser)

        ''' <summary>Stores the WIC staff record and returns it as kept (with its ID).</summary>
        <OperationContract()>
        Function SaveWICStaff(Staff As WICStaff) As WICStaff

        <OperationContract()>
        Sub DeleteWICStaff(WICStaffID As Integer)

        ''' <summary>Sends the message through the mail relay; False when it could not be sent.</summary>
        <OperationContract()>
        Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean

        ''' <summary>Queues the families for the state agency's automated dialer.</summary>
        <OperationContract()>
        Sub AutodialFamilies(StateAgencyID As Integer, FamilyIDs As List(Of Integer))

        ''' <summary>The scheduled batch tasks.</summary>
        <OperationContract()>
        Function GetAutomatedProcessingTasks() As List(Of AutomatedProcessingTask)

        ''' <summary>Stores the scheduled batch task; returns its ID.</summary>
        <OperationContract()>
        Function SaveAutomatedProcessingTask(Task As AutomatedProcessingTask) As Integer

    End Interface

End Namespace
