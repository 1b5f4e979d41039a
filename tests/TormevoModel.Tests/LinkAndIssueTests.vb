''' <summary>Duplicate individual links and customer service issue parties, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class LinkAndIssueTests

    Private ReadOnly m_Client As LinkAndIssueClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of LinkAndIssueClient)()
    End Sub

    <Fact>
    Public Sub LinkIsRefusedWhileEitherIndividualIsAlreadyOnTheWrongSideAndAllowedOnceUnlinked()
        Dim linkID = m_Client.Link(7101, 7102)

        Assert.Equal(DuplicateIndividualLinkValidationStatus.DuplicateIndividualExistedAsPrimary, m_Client.CanLink(7103, 7101))
        Assert.Equal(DuplicateIndividualLinkValidationStatus.PrimaryIndividualExistedAsDuplicate, m_Client.CanLink(7102, 7104))
        Assert.Equal(DuplicateIndividualLinkValidationStatus.PrimaryIndividualLinked, m_Client.CanLink(7105, 7102))
        m_Client.UnLink(linkID)
        Assert.Equal(DuplicateIndividualLinkValidationStatus.IsValid, m_Client.CanLink(7105, 7102))
    End Sub

    <Fact>
    Public Sub IssueIsReadBackWithItsAssignmentAndParties()
        Assert.Equal("3|Vendor 44|Store closed", m_Client.SaveAndReadIssue())
    End Sub

End Class

''' <summary>The calls of LinkAndIssueTests, made in the client's domain.</summary>
Public Class LinkAndIssueClient
    Inherits MarshalByRefObject

    Public Function Link(IndividualID As Integer, DuplicateIndividualID As Integer) As Integer
        Dim newLink As New DuplicateIndividualLink With {.IndividualID = IndividualID, .DuplicateIndividualID = DuplicateIndividualID}
        newLink.Add()
        Return newLink.ID
    End Function

    Public Function CanLink(IndividualID As Integer, DuplicateIndividualID As Integer) As DuplicateIndividualLinkValidationStatus
        Return DuplicateIndividualLink.CanAddDuplicateIndividualLink(IndividualID, DuplicateIndividualID).ValidationStatus
    End Function

    Public Sub UnLink(ID As Integer)
        Call New DuplicateIndividualLink With {.ID = ID}.UnLink()
    End Sub

    Public Function SaveAndReadIssue() As String
        Dim assignment = CustomerServiceIssueAssignment.InsertOrUpdateCustomerServiceIssueAssignment(New CustomerServiceIssueAssignment With {.ClinicID = 3, .AppRoleID = 8})
        Dim complainer = New CustomerServiceIssueParty With {.VendorID = 44}.Save()
        Dim complainee = New CustomerServiceIssueParty With {.IsComplaintee = True, .Other = "Store closed"}.Save()
        Dim issue = CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(New CustomerServiceIssue With {
            .CustomerServiceIssueAssignmentID = assignment.ID, .CustomerServiceIssuePartyComplainerID = complainer.ID, .CustomerServiceIssuePartyComplainteeID = complainee.ID})
        Dim stored = CustomerServiceIssue.GetCustomerServiceIssueByID(issue.ID)
        Return String.Format("{0}|Vendor {1}|{2}", stored.CustomerServiceIssueAssignment.ClinicID, stored.CustomerServiceIssueComplainer.VendorID, stored.CustomerServiceIssueComplainee.Other)
    End Function

End Class
