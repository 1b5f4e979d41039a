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

        ' b6: food-benefit and M-O operations
        <OperationContract()>
        Function GetOutreachOrganizationToClinics(ID As Integer, Arg1 As Integer?, Arg2 As Integer?) As List(Of OutreachOrganizationToClinic)

        <OperationContract()>
        Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As OutreachOrganization

        <OperationContract()>
        Function GetOutreachOrganizationTypes() As List(Of OutreachOrganization)

        <OperationContract()>
        Function SearchOutreachOrganization(OutreachOrganizationID As Integer, NullableOutreachOrganizationTypeID As Integer, Name As Object, ID As Integer, AgencyItem As Object, ClinicItem As Object) As Object

        <OperationContract()>
        Function GetOutreachOrganizationSiteByID(ID As Integer) As OutreachOrganizationSite

        <OperationContract()>
        Function GetNavPages() As IList(Of NavPage)

        <OperationContract()>
        Function GetAllNavDashboardGroups() As List(Of NavDashboardGroup)

        <OperationContract()>
        Function GetOrganization(OrganizationID As Integer) As Organization

        <OperationContract()>
        Function DeleteNewsbyId(ID As Integer) As Boolean

        <OperationContract()>
        Function GetNewsbyId(NewsId As Integer) As Object

        <OperationContract()>
        Function SearchOutreachCampaigns(SearchCriteria As Object) As List(Of OutreachCampaign)

    End Interface

End Namespace
