<Collection("DataServices")>
Public Class AdminAreaTests

    Private ReadOnly m_Client As AdminAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of AdminAreaClient)()
    End Sub

    <Fact>
    Public Sub ApprovedRolesAreAssignedAndLeaveThePendingList()
        Assert.Equal("1 0 True", m_Client.RequestAndApproveRole("adm-approve", 8801))
    End Sub

    <Fact>
    Public Sub DenialNeedsAReasonAndMarksTheApprovalDenied()
        Assert.Equal("False True Moved away 0", m_Client.RequestAndDenyRole("adm-deny", 8802, "Moved away"))
    End Sub

    <Fact>
    Public Sub UsersOfARoleAreCountedOnce()
        Assert.Equal(2, m_Client.UsersHoldingNewRole("adm-role-a", "adm-role-b"))
    End Sub

    <Fact>
    Public Sub ForcedCheckInsAreTheMachinesCheckOutsCheckedInByAUser()
        Assert.Equal("1 0", m_Client.ForcedCheckIns("ADM-HUB-1", "adm-hub-2"))
    End Sub

    <Fact>
    Public Sub AutomatedProcessKeepsOneFormulaSupplierLink()
        Assert.Equal("True 6", m_Client.LinkSupplierTwice(7701, 5, 6))
    End Sub

End Class

''' <summary>The administration calls of the tests, made in the client's domain.</summary>
Public Class AdminAreaClient
    Inherits MarshalByRefObject

    Private Shared Function NewUser(UserName As String) As Integer
        Return DataServicesFactory.GetSecurityDataservice().SaveAppUser(New AppUser With {.UserName = UserName, .FirstName = "Pat", .LastName = UserName, .IsActive = True, .StartDate = Date.Today})
    End Function

    Private Shared Function NewRole(Name As String) As AppRole
        Dim role As New AppRole With {.Name = Name, .IsActive = True}
        role.SaveAppRole()
        Return role
    End Function

    ''' <summary>
    ''' Asks for a new role at the agency (as UserRoleAssociation does), finds it by user name and
    ''' role (as RoleApproval searches) and approves it: "found left assigned".
    ''' </summary>
    Public Function RequestAndApproveRole(UserName As String, LocalAgencyID As Integer) As String
        Dim userID = NewUser(UserName)
        Dim role = NewRole(UserName & " role")
        AppUserAppRoleClinicApproval.SaveOrUpdateAppUserAppRoleClinicApprovals(New List(Of AppUserAppRoleClinicApproval) From {
            New AppUserAppRoleClinicApproval With {.AppUserID = userID, .AppRoleID = role.ID, .LocalAgencyID = LocalAgencyID, .FTE = "1"}})
        Dim search As New RoleApproval With {.UserID = UserName, .ExactUserID = True}
        Dim found = search.GetList(New List(Of Integer) From {LocalAgencyID}, New List(Of Integer), New List(Of Integer) From {role.ID}, False)
        search.ApproveRoles(found)
        Dim left = search.GetList(New List(Of Integer) From {LocalAgencyID}, New List(Of Integer), New List(Of Integer), False).Count
        Dim assigned = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByUserSystemID(userID).Any(Function(a) a.AppRoleID = role.ID AndAlso a.LocalAgencyID = LocalAgencyID)
        Return found.Count & " " & left & " " & assigned
    End Function

    ''' <summary>Denies a requested role first without and then with a reason: "saved-without-reason denied reason left".</summary>
    Public Function RequestAndDenyRole(UserName As String, LocalAgencyID As Integer, Reason As String) As String
        Dim userID = NewUser(UserName)
        Dim role = NewRole(UserName & " role")
        Dim approvalID = AppUserAppRoleClinicApproval.SaveOrUpdateAppUserAppRoleClinicApprovals(New List(Of AppUserAppRoleClinicApproval) From {
            New AppUserAppRoleClinicApproval With {.AppUserID = userID, .AppRoleID = role.ID, .LocalAgencyID = LocalAgencyID}}).Single().RecordId
        Dim search As New RoleApproval
        Dim denial As New RoleApprovalDenial With {.DeniedItems = New List(Of AppUserAppRoleClinicApproval) From {search.GetApprovalByID(approvalID)}}
        Dim withoutReason = denial.UpdateDeniedItems().Single().Success
        denial.Reason = Reason
        denial.UpdateDeniedItems()
        Dim stored = search.GetApprovalByID(approvalID)
        Dim left = search.GetList(New List(Of Integer) From {LocalAgencyID}, New List(Of Integer), New List(Of Integer), False).Count
        Return withoutReason & " " & stored.IsDenied & " " & stored.DeniedReason & " " & left
    End Function

    ''' <summary>Assigns a new role to two users, one of them twice; how many users the role counts.</summary>
    Public Function UsersHoldingNewRole(FirstUserName As String, SecondUserName As String) As Integer
        Dim role = NewRole(FirstUserName & " shared role")
        Dim first = NewUser(FirstUserName)
        Dim second = NewUser(SecondUserName)
        AppUserAppRoleClinic.SaveOrUpdateAppUserAppRoleClinics(New List(Of AppUserAppRoleClinic) From {
            New AppUserAppRoleClinic With {.AppUserID = first, .AppRoleID = role.ID, .ClinicID = 1},
            New AppUserAppRoleClinic With {.AppUserID = first, .AppRoleID = role.ID, .ClinicID = 2},
            New AppUserAppRoleClinic With {.AppUserID = second, .AppRoleID = role.ID, .ClinicID = 1}})
        Return InventorySurvey.GetAppUsersByRole(role.ID).Count
    End Function

    ''' <summary>
    ''' Checks in by force one of two check-outs of the first machine and one of the second's
    ''' checked in by nobody: "forced-of-first forced-of-second".
    ''' </summary>
    Public Function ForcedCheckIns(FirstMachine As String, SecondMachine As String) As String
        Checkout.ForceCheckIn(New List(Of Checkout) From {
            New Checkout With {.MachineName = FirstMachine, .CheckOutDate = Date.Today, .CheckInDate = Date.Today, .CheckInByAppUserID = 1},
            New Checkout With {.MachineName = FirstMachine, .CheckOutDate = Date.Today},
            New Checkout With {.MachineName = SecondMachine, .CheckOutDate = Date.Today}})
        Return Checkout.GetForcedCheckIns(FirstMachine.ToLower()).Count & " " & Checkout.GetForcedCheckIns(SecondMachine).Count
    End Function

    ''' <summary>Links the task to one supplier, then another: "same-link supplier".</summary>
    Public Function LinkSupplierTwice(AutomatedProcessID As Integer, FirstSupplierID As Integer, SecondSupplierID As Integer) As String
        Dim first = FormulaSupplierToAutomatedProcess.InsertOrUpdateFormulaSupplierToAutomatedProcess(FirstSupplierID, AutomatedProcessID)
        Dim second = FormulaSupplierToAutomatedProcess.InsertOrUpdateFormulaSupplierToAutomatedProcess(SecondSupplierID, AutomatedProcessID)
        Return (first = second) & " " & FormulaSupplierToAutomatedProcess.GetFormulaSupplierToAutomatedProcess(AutomatedProcessID).FormulaSupplierID
    End Function

End Class
