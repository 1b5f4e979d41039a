<Collection("DataServices")>
Public Class SecurityOperationsTests

    Private ReadOnly m_Client As SecurityOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of SecurityOperationsClient)()
    End Sub

    <Fact>
    Public Sub SeededAdministratorSignsInAtTheSeededClinicWithEveryMenu()
        Assert.Equal("Success True|Denver Central Clinic|True|True|30", m_Client.SignInAsAdministrator())
    End Sub

    <Fact>
    Public Sub SecurityQuestionsAreThoseOfTheUsersType()
        Assert.Equal({"What is the name of your first store?"}, m_Client.Questions(CInt(AppUser.AppUserType.Vendor)))
    End Sub

End Class

''' <summary>The sign-in and security calls of the tests, made in the client's domain.</summary>
Public Class SecurityOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Signs in as the seeded administrator the way LoginVM does and takes the work location; answers
    ''' "result default-location-set|clinic|every page permitted|a screen's permission granted|days in advance".
    ''' </summary>
    Public Function SignInAsAdministrator() As String
        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        Dim user As AppUser = AppUser.AuthenticateUser("admin", "Admin123!", result, status, needsInternalLogin, errorMessage)
        AppUser.GetWorkLocation()
        Dim permittedPages = AppUser.AppUserPermissions.Where(Function(p) p.NavPageID.HasValue).Select(Function(p) p.NavPageID.Value).ToList()
        Dim everyPage As Boolean = NavPage.GetNavPages().Any() AndAlso NavPage.GetNavPages().All(Function(p) permittedPages.Contains(p.ID))
        Return result.ToString() & " " & (status = AssociatedLocationStatus.ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT) & "|" & AppUser.SelectedClinicLocation?.ClinicName & "|" & everyPage & "|" &
            Security.SecurityManager.HasAccess(60042) & "|" & SystemConfiguration.Current.DaysInAdvance
    End Function

    ''' <summary>The questions ChangePasswordVM offers a user of that type (the seed holds one for vendors).</summary>
    Public Function Questions(AppUserTypeID As Integer) As String()
        Return DataServicesFactory.GetSecurityDataservice().GetSecurityQuestions(AppUserTypeID).Select(Function(q) q.Question).ToArray()
    End Function

End Class
