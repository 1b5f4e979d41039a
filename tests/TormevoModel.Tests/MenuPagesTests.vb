<Collection("DataServices")>
Public Class MenuPagesTests

    Private ReadOnly m_Client As MenuPagesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of MenuPagesClient)()
    End Sub

    <Fact>
    Public Sub MenuFixedEntriesArePagesTheAdministratorMayOpen()
        Assert.Equal({True, True, True, True, True}, m_Client.FixedEntryRights({70004, 70024, 60098, 30038, 30017}))
    End Sub

End Class

''' <summary>The menu's calls of the tests, made in the client's domain.</summary>
Public Class MenuPagesClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Signs in as the seeded administrator and builds the page rights as NavigationManager.UpdateStaticMenuItemsAccessibility
    ''' does (every page: may the user open it); answers the rights of those page IDs, which Menu reads with Item.
    ''' </summary>
    Public Function FixedEntryRights(PageIDs As Integer()) As Boolean()
        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        AppUser.AuthenticateUser("admin", "Admin123!", result, status, needsInternalLogin, errorMessage)
        AppUser.GetWorkLocation()
        Dim permitted = New HashSet(Of Integer)(AppUser.AppUserPermissions.Where(Function(p) p.NavPageID.HasValue).Select(Function(p) p.NavPageID.Value))
        Dim rights = NavPage.GetNavPages().ToDictionary(Function(p) p.ID, Function(p) permitted.Contains(p.ID))
        Return PageIDs.Select(Function(id) rights.Item(id)).ToArray()
    End Function

End Class
