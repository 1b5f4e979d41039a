''' <summary>
''' Covers sign-in outcomes, lockout after three wrong passwords, the federal fiscal year lookup and
''' case-file numbering. All of it goes through the fixture's shared DataServicesClient rather than
''' a client of its own.
''' </summary>
<Collection("DataServices")>
Public Class SignInTests

    Private ReadOnly m_Client As DataServicesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.Client
    End Sub

    <Fact>
    Public Sub RightPasswordSignsTheUserIn()
        m_Client.SaveUser("ann.signin", "Secret1!")
        ' The user is saved in lower case and signs in typed in upper case.
        Assert.Equal("Success 0 signed in", m_Client.Authenticate("ANN.SIGNIN", "Secret1!"))
    End Sub

    <Fact>
    Public Sub ThirdWrongPasswordLocksTheAccountEvenForTheRightOne()
        m_Client.SaveUser("bob.lockout", "Secret1!")
        Assert.Equal("InvalidPassword 1", m_Client.Authenticate("bob.lockout", "wrong"))
        Assert.Equal("InvalidPassword 2", m_Client.Authenticate("bob.lockout", "wrong"))
        Assert.Equal("AccountIsLockedOut 3", m_Client.Authenticate("bob.lockout", "wrong"))
        ' Once locked, even the right password is refused, and the count stays at 3.
        Assert.Equal("LastAccessWaitPeriod 3", m_Client.Authenticate("bob.lockout", "Secret1!"))
    End Sub

    <Fact>
    Public Sub UnknownUserIsNotSignedIn()
        Assert.Equal("UserDoesNotExists", m_Client.Authenticate("nobody.here", "Secret1!"))
    End Sub

    <Fact>
    Public Sub FederalYearIsFoundAsFFY()
        Assert.Equal("FFY now", m_Client.CurrentFiscalYear(YearTypeEnum.Federal, "FFY now", YearTypeEnum.FFY))
    End Sub

    <Fact>
    Public Sub CaseFilesAreNumberedInTurnAndFoundByStatus()
        Assert.Equal("1|0", m_Client.OpenTwoCaseFilesAndCloseOne(4711))
    End Sub

End Class
