''' <summary>
''' Checks user search, sign-in at a single assigned location and the administrator's dashboard.
''' Each scenario runs in a ShellAndSignInClient that the DataServicesFixture creates, so every
''' model call happens on the client's side of the MarshalByRefObject boundary, and the tests only
''' compare the strings or arrays the client builds. SaveUser feeds both the search test and
''' SignInWithOneLocation. That method then assigns a role and authenticates. It must call
''' AppUser.GetWorkLocation before reading AppUser's selected locations and LocationContext, the
''' shared state the sign-in sets.
''' </summary>
<Collection("DataServices")>
Public Class ShellAndSignInTests

    ''' <summary>
    ''' Each test saves users under names of its own, since every class in the "DataServices"
    ''' collection shares the one fixture.
    ''' </summary>
    Private ReadOnly m_Client As ShellAndSignInClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of ShellAndSignInClient)()
    End Sub

    <Fact>
    Public Sub UserSearchFindsUsersByUserNameAndByTheirOrTheirPersonsLastName()
        ' zoe gets her own names, while zed has none of his own and only a person whose last name
        ' is Leeward. The searches below therefore show which name each match came from.
        m_Client.SaveUser("zoe.search", "Zoe", "Quill", Nothing)
        m_Client.SaveUser("zed.search", Nothing, Nothing, "Leeward")
        ' A non-exact "z" matches both saved users, and Search sorts the names, so zed precedes
        ' zoe whatever order the store returns.
        Assert.Equal({"zed.search", "zoe.search"}, m_Client.Search("z", False, Nothing))
        Assert.Equal({"admin"}, m_Client.Search("admin", True, Nothing))
        Assert.Equal({"zed.search"}, m_Client.Search(Nothing, False, "Leeward"))
        ' "Quil" is only part of Quill, so the last-name filter matches partially.
        Assert.Equal({"zoe.search"}, m_Client.Search(Nothing, False, "Quil"))
    End Sub

    <Fact>
    Public Sub UserWithOneLocationAndNoDefaultWorksThere()
        ' Each expected string reads: the return code and whether the status is single-location,
        ' then the two context checks, then the seeded location's name, then whether the
        ' assignment is listed under that location.
        Assert.Equal("Success True|True True|Denver Local Agency|True", m_Client.SignInWithOneLocation("one.agency", Nothing, 1))
        Assert.Equal("Success True|True True|Denver Central Clinic|True", m_Client.SignInWithOneLocation("one.clinic", 1, Nothing))
    End Sub

    <Fact>
    Public Sub DashboardShowsTheUsersMainDashboardGroupsAndTheNewsOfTheLocation()
        Assert.Equal("Participant Services: Search participants, Clinic dashboard, Clinic calendar|Vendor Management: Search vendors|Reports: Reports|True",
                     m_Client.AdministratorsDashboard())
    End Sub

End Class

''' <summary>The sign-in, user search and dashboard calls of the tests, made in the client's domain.</summary>
Public Class ShellAndSignInClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Used both to hash the saved password and to sign in, so the two stay in step; the hash also
    ''' takes the user name.
    ''' </summary>
    Private Const Password As String = "Secret1!"

    ''' <summary>Saves an active user with the user's own names or (PersonLastName) a person's.</summary>
    Public Function SaveUser(UserName As String, FirstName As String, LastName As String, PersonLastName As String) As Integer
        ' Returns the ID SaveAppUser gives back, which SignInWithOneLocation uses to find the
        ' user's assignment. A Person, with first name Pat, is attached only when PersonLastName
        ' is given.
        Return DataServicesFactory.GetSecurityDataservice().SaveAppUser(New AppUser With {.UserName = UserName, .Password = AppUser.HashPassword(UserName, Password),
            .FirstName = FirstName, .LastName = LastName, .IsActive = True, .StartDate = Date.Today, .AppUserTypeID = CInt(AppUser.AppUserType.Analyst),
            .Person = If(PersonLastName Is Nothing, Nothing, New Person With {.FirstName = "Pat", .LastName = PersonLastName})})
    End Function

    ''' <summary>The user names the user search (AppUserSearch's filter) finds, in order.</summary>
    Public Function Search(UserID As String, IsUserIDExact As Boolean, LastName As String) As String()
        Return AppUser.GetUsersByCriteria(New AppUserSearchFilter With {.UserID = UserID, .IsUserIDExact = IsUserIDExact, .LastName = LastName}).
            Select(Function(u) u.UserName).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>
    ''' Saves a user assigned (by the administrator role) to one clinic or one local agency, without a default, and
    ''' signs in as LoginVM does; answers "result the-status-LoginVM-goes-on-with|at-that-level the-same-level-as-the-location-
    ''' screens-name-it|location|the location's assignments list the user".
    ''' </summary>
    Public Function SignInWithOneLocation(UserName As String, ClinicID As Integer?, LocalAgencyID As Integer?) As String
        Dim userID As Integer = SaveUser(UserName, "One", "Location", Nothing)
        ' The state agency is set to 1 only in the local-agency case. CType gives the If an
        ' Integer? type, because If(…, Nothing, 1) alone would be Integer and turn Nothing into 0.
        AppUserAppRoleClinic.SaveOrUpdateAppUserAppRoleClinics(New List(Of AppUserAppRoleClinic) From {
            New AppUserAppRoleClinic With {.AppUserID = userID, .AppRoleID = 1, .ClinicID = ClinicID, .LocalAgencyID = LocalAgencyID, .StateAgencyID = If(ClinicID.HasValue, Nothing, CType(1, Integer?))}})

        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        AppUser.AuthenticateUser(UserName, Password, result, status, needsInternalLogin, errorMessage)
        ' Must run after authentication and before the reads below, which take the selected
        ' clinic, local agency and LocationContext from AppUser.
        AppUser.GetWorkLocation()

        Dim location As String, atLevel As Boolean, sameLevel As Boolean, assignments As List(Of AppUserAppRoleClinic)
        If ClinicID.HasValue Then
            location = AppUser.SelectedClinicLocation?.ClinicName
            atLevel = AppUser.LocationContext = LocationContext.Clinic
            sameLevel = AppUser.LocationContext = LocationContext.ClinicLevelContext
            assignments = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(ClinicID.Value)
        Else
            location = AppUser.SelectedLocalAgency?.LocalAgencyName
            atLevel = AppUser.LocationContext = LocationContext.Local
            sameLevel = AppUser.LocationContext = LocationContext.LocalAgency
            assignments = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByLocalAgency(LocalAgencyID.Value)
        End If
        ' Booleans concatenate as True or False and the return code as its name, e.g. "Success
        ' True|True True|Denver Local Agency|True".
        Return result.ToString() & " " & (status = AssociatedLocationStatus.SingleLocation) & "|" & atLevel & " " & sameLevel & "|" & location & "|" &
            assignments.Any(Function(a) a.AppUserID = userID)
    End Function

    ''' <summary>
    ''' Signs in as the seeded administrator and reads what the Dashboard shows at the work location: its main
    ''' dashboard groups ("title: link, link|...") and whether the seeded news is among the location's news.
    ''' </summary>
    Public Function AdministratorsDashboard() As String
        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        Dim user As AppUser = AppUser.AuthenticateUser("admin", "Admin123!", result, status, needsInternalLogin, errorMessage)
        AppUser.GetWorkLocation()
        ' Keeps only groups of dashboard type 1, ordered by DisplayOrder, each rendered as "title:
        ' item, item" with its items in their own display order.
        Dim groups = New NavDashboardGroup().GetNavDashboardGroupsForUser(user.ID, 0, 0, AppUser.SelectedClinicLocation.ID).
            Where(Function(g) g.DashboardTypeID = 1).OrderBy(Function(g) g.DisplayOrder).
            Select(Function(g) g.Title & ": " & String.Join(", ", g.NavDashboardItems.OrderBy(Function(i) i.DisplayOrder).Select(Function(i) i.Title)))
        ' Needs all three selected locations set by GetWorkLocation; the expected True means the
        ' seeded welcome news is listed for that clinic.
        Dim locationNews = News.GetDashboardNewsList(AppUser.SelectedStateAgency.ID, AppUser.SelectedLocalAgency.ID, AppUser.SelectedClinicLocation.ID)
        Return String.Join("|", groups) & "|" & locationNews.Any(Function(n) n.Title = "Welcome to Tormevo Clinic")
    End Function

End Class
