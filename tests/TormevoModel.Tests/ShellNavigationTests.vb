<Collection("DataServices")>
Public Class ShellNavigationTests

    Private ReadOnly m_Client As ShellNavigationClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of ShellNavigationClient)()
    End Sub

    <Fact>
    Public Sub FamilyOfAPersonChosenInTheSearchIsTheCurrentFamily()
        Assert.Equal("24001|Ximena, Zelinda|Zelinda", m_Client.ChooseInSearch(24001, "Zelinda"))
    End Sub

    <Fact>
    Public Sub ParticipantPageOpenedAfterChoosingAPersonGetsThatPerson()
        Assert.Equal(Date.Today.AddDays(100), m_Client.BreastPumpFollowUpReturnDate(24002, "Yolotl"))
    End Sub

    <Fact>
    Public Sub ClinicDashboardOpensParticipantServicesPagesWithTheirViewModels()
        Assert.Equal({True, True, True, True, True, True}, m_Client.DashboardPagesKeepTheApplicant())
    End Sub

    <Fact>
    Public Sub PagesMenuLeavesOutPagesOpenedWithTheirViewModelUnderTheProcessDashboard()
        Assert.Equal("True|False False|79 79", m_Client.ProcessPagesOnPagesMenu())
    End Sub

End Class

''' <summary>The shell's navigation calls of the tests (search, the pages' context, the menus), made in the client's domain.</summary>
Public Class ShellNavigationClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Stores a family of two women, finds one by first name as FamilySearch's participant search does and opens her as
    ''' FamilySearch.OnThreadedOpenFamily does (the result's family from the cache, the member of the result's ID); answers
    ''' "the family published as the current family|its members' first names|the applicant's first name".
    ''' </summary>
    Public Function ChooseInSearch(FamilyID As Integer, FirstName As String) As String
        Dim chosen = OpenChosenPerson(FamilyID, FirstName)
        Return chosen.Item1.ID & "|" & String.Join(", ", chosen.Item1.AllIndividuals.Select(Function(i) i.FirstName).OrderBy(Function(n) n)) & "|" & chosen.Item2.FirstName
    End Function

    ''' <summary>
    ''' A woman certified until 100 days from today, chosen in the search; the expected return date that BreastPumpFollowUpVM
    ''' (a Participant Services page reading the current applicant) defaults to: her active certification's end.
    ''' </summary>
    Public Function BreastPumpFollowUpReturnDate(FamilyID As Integer, FirstName As String) As Date
        Dim person = OpenChosenPerson(FamilyID, FirstName).Item2
        DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = person.ID, .Individual = New Individual With {.ID = person.ID},
            .StartDate = Date.Today.AddDays(-10), .EndDate = Date.Today.AddDays(100)})
        Return BreastPumpIssuanceContact.GetActiveCertificationDetails(person.ID).EndDate
    End Function

    ''' <summary>
    ''' Signed in as the administrator, the page ClinicDashboard.NavigateToFamily looks up for each NavPages ID: whether it
    ''' names a view and a view model, and its view is a Participant Services page the user may open (one that the
    ''' navigation managers show in the family folder, keeping the applicant the dashboard sets).
    ''' </summary>
    Public Function DashboardPagesKeepTheApplicant() As Boolean()
        Dim pages = NavPage.GetNavPages()
        Dim participantViews = AdministratorsPages().Where(Function(p) p.NavModule IsNot Nothing AndAlso p.NavModule.Name = "Participant Services").Select(Function(p) p.View).ToList()
        Return [Enum].GetValues(GetType(NavPages)).Cast(Of Integer)().Select(Function(id) pages.Where(Function(p) p.ID = id).SingleOrDefault()).
            Select(Function(p) p IsNot Nothing AndAlso Not String.IsNullOrEmpty(p.ViewModel) AndAlso participantViews.Contains(p.View)).ToArray()
    End Function

    ''' <summary>
    ''' The Pages menu as the shell builds it (the administrator's top-level "Clinic" pages): whether it offers the process
    ''' dashboard, then batch process detail and redemption process flow; then their parents.
    ''' </summary>
    Public Function ProcessPagesOnPagesMenu() As String
        Dim permitted = AdministratorsPages()
        Dim menu = permitted.Where(Function(p) Not p.ParentID.HasValue AndAlso p.NavModule IsNot Nothing AndAlso p.NavModule.Name = "Clinic").Select(Function(p) p.ID).ToList()
        Dim parent = Function(ID As Integer) permitted.Single(Function(p) p.ID = ID).ParentID.GetValueOrDefault()
        Return menu.Contains(79) & "|" & menu.Contains(4) & " " & menu.Contains(82) & "|" & parent(4) & " " & parent(82)
    End Function

    Private Shared Function AdministratorsPages() As List(Of NavPage)
        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        AppUser.AuthenticateUser("admin", "Admin123!", result, status, needsInternalLogin, errorMessage)
        Dim permitted = New HashSet(Of Integer)(AppUser.AppUserPermissions.Where(Function(p) p.NavPageID.HasValue).Select(Function(p) p.NavPageID.Value))
        Return NavPage.GetNavPages().Where(Function(p) permitted.Contains(p.ID)).ToList()
    End Function

    ''' <summary>The family (from the cache) and the member that FamilySearch opens for the search result of FirstName.</summary>
    Private Shared Function OpenChosenPerson(FamilyID As Integer, FirstName As String) As Tuple(Of Family, Individual)
        DataServicesFactory.GetFamilyDataservice().SaveFamily(New Family With {.ID = FamilyID, .ClinicID = 1})
        For Each name In {FirstName, "Ximena"}
            Call New Woman With {.FamilyID = FamilyID, .FirstName = name, .LastName = "Navarrete", .DateOfBirth = #1994-02-02#}.UpdateWoman()
        Next
        Dim found = FamilySearch_Result.GetSearchResults(False, True, False, False, FirstName, True, "Navarrete", True, Nothing, Nothing, False,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, False, Nothing, False).Single(Function(r) r.FamilyID = FamilyID)
        Assert.Equal("i", found.Role.ToLower())
        Dim family As Family = Cache.Retrieve(Of Family)(found.FamilyID)
        Return Tuple.Create(family, family.AllIndividuals.FirstOrDefault(Function(i) i.ID = found.ID))
    End Function

End Class
