''' <summary>
''' Stand-in for the common service: checked-out clinics from the store, a TCP check of a server,
''' uploaded text files read from the UploadedDirectory folder, and state agencies and Phalcon
''' messages kept in the store.
''' </summary>
Public Class CommonService
    Implements ICommonDataService

    Public Function GetAllCheckoutedClinicIDs() As String Implements ICommonDataService.GetAllCheckoutedClinicIDs
        Return String.Join(",", CheckOuts.Keys.OrderBy(Function(id) id))
    End Function

    Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements ICommonDataService.IsServerAvailable
        Using client As New Net.Sockets.TcpClient()
            Try
                Return client.ConnectAsync(Server, Port).Wait(Timeout)
            Catch ex As AggregateException
                Return False
            End Try
        End Using
    End Function

    Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements ICommonDataService.ReadAllTextUpload
        Dim upload As String = Path.Combine(If(ConfigurationManager.AppSettings("UploadedDirectory"), ""), Path.GetFileName(FileName))
        If Not File.Exists(upload) Then
            ErrorDescription = "Uploaded file not found: " & FileName
            Return False
        End If
        FileStream = File.ReadAllText(upload)
        Return True
    End Function

    Public Function GetStateAgencies() As List(Of StateAgency) Implements ICommonDataService.GetStateAgencies
        Return Table(Of StateAgency).All()
    End Function

    Public Function GetPhalconMessages(MessageControlID As String) As List(Of PhalconMessage) Implements ICommonDataService.GetPhalconMessages
        Return Table(Of PhalconMessage).Where(Function(m) m.MessageControlID = MessageControlID)
    End Function

    ' b6: food-benefit and M-O operations
    Public Function GetOutreachOrganizationToClinics(ID As Integer, Arg1 As Integer?, Arg2 As Integer?) As List(Of OutreachOrganizationToClinic) Implements ICommonDataService.GetOutreachOrganizationToClinics
        Throw Lacks("OutreachOrganizationToClinic data behind GetOutreachOrganizationToClinics")
    End Function

    Public Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As OutreachOrganization Implements ICommonDataService.GetOutreachOrganizationByID
        Return Table(Of OutreachOrganization).Find(CInt(OutreachOrganizationID))
    End Function

    Public Function GetOutreachOrganizationTypes() As List(Of OutreachOrganization) Implements ICommonDataService.GetOutreachOrganizationTypes
        Throw Lacks("OutreachOrganization data behind GetOutreachOrganizationTypes")
    End Function

    Public Function SearchOutreachOrganization(OutreachOrganizationID As Integer, NullableOutreachOrganizationTypeID As Integer, Name As Object, ID As Integer, AgencyItem As Object, ClinicItem As Object) As Object Implements ICommonDataService.SearchOutreachOrganization
        Throw Lacks("OutreachOrganization data behind SearchOutreachOrganization")
    End Function

    Public Function GetOutreachOrganizationSiteByID(ID As Integer) As OutreachOrganizationSite Implements ICommonDataService.GetOutreachOrganizationSiteByID
        Return Table(Of OutreachOrganizationSite).Find(CInt(ID))
    End Function

    Public Function GetNavPages() As IList(Of NavPage) Implements ICommonDataService.GetNavPages
        Throw Lacks("NavPage data behind GetNavPages")
    End Function

    Public Function GetAllNavDashboardGroups() As List(Of NavDashboardGroup) Implements ICommonDataService.GetAllNavDashboardGroups
        Return Table(Of NavDashboardGroup).All()
    End Function

    Public Function GetOrganization(OrganizationID As Integer) As Organization Implements ICommonDataService.GetOrganization
        Return Table(Of Organization).Find(CInt(OrganizationID))
    End Function

    Public Function DeleteNewsbyId(ID As Integer) As Boolean Implements ICommonDataService.DeleteNewsbyId
        Throw Lacks("News data behind DeleteNewsbyId")
    End Function

    Public Function GetNewsbyId(NewsId As Integer) As Object Implements ICommonDataService.GetNewsbyId
        Throw Lacks("News data behind GetNewsbyId")
    End Function

    Public Function SearchOutreachCampaigns(SearchCriteria As Object) As List(Of OutreachCampaign) Implements ICommonDataService.SearchOutreachCampaigns
        Throw Lacks("OutreachCampaign data behind SearchOutreachCampaigns")
    End Function

End Class
