''' <summary>Duplicate individual links and customer service issue parties, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class LinkAndIssueTests

    ''' <summary>
    ''' All model calls go through this client from the fixture, so they run in the client's domain
    ''' that LinkAndIssueClient serves by inheriting MarshalByRefObject.
    ''' </summary>
    Private ReadOnly m_Client As LinkAndIssueClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of LinkAndIssueClient)()
    End Sub

    <Fact>
    Public Sub LinkIsRefusedWhileEitherIndividualIsAlreadyOnTheWrongSideAndAllowedOnceUnlinked()
        ' Links 7101 as the individual and 7102 as its duplicate. The returned ID is kept so this
        ' same link can be removed before the last check.
        Dim linkID = m_Client.Link(7101, 7102)

        ' 7101 is already the individual of a link, so offering it as a duplicate is refused.
        Assert.Equal(DuplicateIndividualLinkValidationStatus.DuplicateIndividualExistedAsPrimary, m_Client.CanLink(7103, 7101))
        ' 7102 is already a duplicate, so offering it as the individual is refused.
        Assert.Equal(DuplicateIndividualLinkValidationStatus.PrimaryIndividualExistedAsDuplicate, m_Client.CanLink(7102, 7104))
        ' 7102 is offered again as a duplicate while its link still stands.
        Assert.Equal(DuplicateIndividualLinkValidationStatus.PrimaryIndividualLinked, m_Client.CanLink(7105, 7102))
        m_Client.UnLink(linkID)
        ' The same pair is valid once the link is gone, so the refusal at the line before the
        ' unlink came only from that link. The test relies on IDs 7101 to 7105 having no other
        ' links.
        Assert.Equal(DuplicateIndividualLinkValidationStatus.IsValid, m_Client.CanLink(7105, 7102))
    End Sub

    <Fact>
    Public Sub IssueIsReadBackWithItsAssignmentAndParties()
        ' The expected text is ClinicID 3, VendorID 44 and the complainee's Other text, in the
        ' format built by SaveAndReadIssue.
        Assert.Equal("3|Vendor 44|Store closed", m_Client.SaveAndReadIssue())
    End Sub

    ''' <summary>Create Customer Service Issue, its assignment popup and its resolution: the seeded type, "Open", priority and resolution type, and the page's status 4 once resolved.</summary>
    <Fact>
    Public Sub IssueIsCreatedAssignedAndResolved()
        ' Category 5 picks the first issue type of that category. The 4 is the stored status ID
        ' after resolving, followed by the name of the first resolution type.
        Assert.Equal("Other complaint|Open|Normal|4 Resolved with the party", m_Client.CreateAssignAndResolve(ReportedAboutCategory:=5))
    End Sub

End Class

''' <summary>The calls of LinkAndIssueTests, made in the client's domain.</summary>
Public Class LinkAndIssueClient
    Inherits MarshalByRefObject

    Public Function Link(IndividualID As Integer, DuplicateIndividualID As Integer) As Integer
        Dim newLink As New DuplicateIndividualLink With {.IndividualID = IndividualID, .DuplicateIndividualID = DuplicateIndividualID}
        newLink.Add()
        ' The ID is read after Add, and it is what UnLink later receives.
        Return newLink.ID
    End Function

    Public Function CanLink(IndividualID As Integer, DuplicateIndividualID As Integer) As DuplicateIndividualLinkValidationStatus
        ' Only the validation status is returned, so the tests compare enum values alone.
        Return DuplicateIndividualLink.CanAddDuplicateIndividualLink(IndividualID, DuplicateIndividualID).ValidationStatus
    End Function

    Public Sub UnLink(ID As Integer)
        ' A link holding nothing but its ID is enough for UnLink.
        Call New DuplicateIndividualLink With {.ID = ID}.UnLink()
    End Sub

    Public Function SaveAndReadIssue() As String
        ' The assignment and both parties are saved before the issue so their IDs can be set on
        ' it.
        Dim assignment = CustomerServiceIssueAssignment.InsertOrUpdateCustomerServiceIssueAssignment(New CustomerServiceIssueAssignment With {.ClinicID = 3, .AppRoleID = 8})
        Dim complainer = New CustomerServiceIssueParty With {.VendorID = 44}.Save()
        Dim complainee = New CustomerServiceIssueParty With {.IsComplaintee = True, .Other = "Store closed"}.Save()
        Dim issue = CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(New CustomerServiceIssue With {
            .CustomerServiceIssueAssignmentID = assignment.ID, .CustomerServiceIssuePartyComplainerID = complainer.ID, .CustomerServiceIssuePartyComplainteeID = complainee.ID})
        ' Reads the issue back by ID, so the answer comes from the stored assignment and parties,
        ' not the objects built here.
        Dim stored = CustomerServiceIssue.GetCustomerServiceIssueByID(issue.ID)
        Return String.Format("{0}|Vendor {1}|{2}", stored.CustomerServiceIssueAssignment.ClinicID, stored.CustomerServiceIssueComplainer.VendorID, stored.CustomerServiceIssueComplainee.Other)
    End Function

    ''' <summary>
    ''' Creates an issue reported about the category, with its first type and the "Open" status, as the page does; assigns it
    ''' (assignment, priority, task) as the popup does; resolves it with the first resolution type and the "Resolved" status:
    ''' "type|status when created|priority|status ID and resolution when resolved".
    ''' </summary>
    Public Function CreateAssignAndResolve(ReportedAboutCategory As Integer) As String
        Dim config = Tormevo.Model.Configuration.Current
        ' First throws when no type has this category.
        Dim issueType = config.CustomerServiceIssueTypes.First(Function(t) t.IssueTypeCategory = ReportedAboutCategory)
        Dim issue = CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(New CustomerServiceIssue With {.IssueCreatedDate = Date.Today, .IncidentDate = Date.Today, .TargetResolutionDate = Date.Today.AddDays(30),
            .ctCustomerServiceIssueStatusID = config.CustomerServiceIssueStatuses.Single(Function(s) s.Name = "Open").ID, .lkCustomerServiceIssueTypeID = issueType.ID, .Description = "Phone unanswered"})
        ' The status name comes from the issue as stored, so "Open" in the answer shows what was
        ' saved at creation.
        Dim opened = config.CustomerServiceIssueStatuses.Single(Function(s) s.ID = CustomerServiceIssue.GetCustomerServiceIssueByID(issue.ID).ctCustomerServiceIssueStatusID).Name
        issue.CustomerServiceIssueAssignmentID = CustomerServiceIssueAssignment.InsertOrUpdateCustomerServiceIssueAssignment(New CustomerServiceIssueAssignment With {.ClinicID = 1, .AppRoleID = 1}).ID
        issue.ctWICTaskPriorityLevelID = config.WICTaskPriorityLevels.First().ID
        CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(issue)
        ' The task is created only after the issue is saved with its assignment and priority.
        WICTask.CreateCustomerServiceIssueAssignedToResolveTask(issue)
        issue.lkCustomerServiceIssueResolutionTypeID = config.CustomerServiceIssueResolutionTypes.First().ID
        issue.ctCustomerServiceIssueStatusID = config.CustomerServiceIssueStatuses.Single(Function(s) s.Name = "Resolved").ID
        issue.ResolutionDate = Date.Today
        CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(issue)
        ' The issue is saved as resolved before its task is closed.
        WICTask.CloseCustomerServiceIssueWICTask(issue.ID)
        Dim stored = CustomerServiceIssue.GetCustomerServiceIssueByID(issue.ID)
        ' Value on the priority and resolution type IDs throws if either was not stored. The
        ' status is reported as its number, not its name.
        Return String.Format("{0}|{1}|{2}|{3} {4}", config.CustomerServiceIssueTypes.Single(Function(t) t.ID = stored.lkCustomerServiceIssueTypeID).Name, opened,
            config.WICTaskPriorityLevels.Single(Function(p) p.ID = stored.ctWICTaskPriorityLevelID.Value).Name, stored.ctCustomerServiceIssueStatusID,
            config.CustomerServiceIssueResolutionTypes.Single(Function(r) r.ID = stored.lkCustomerServiceIssueResolutionTypeID.Value).Name)
    End Function

End Class
