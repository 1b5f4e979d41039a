Namespace Tormevo.Model

    ''' <summary>
    ''' Customer service issue record, as the view models read it.
    ''' </summary>
    Public Class CustomerServiceIssue
        Inherits ModelBase

        Public Property CommentThreadID As Integer?
        Public Property CustomerServiceIssueAssignment As String
        Public Property CustomerServiceIssueAssignmentID As Integer?
        Public Property CustomerServiceIssueComplainee As String
        Public Property CustomerServiceIssueComplainer As String
        Public Property CustomerServiceIssuePartyComplainerID As Integer
        Public Property CustomerServiceIssuePartyComplainteeID As Integer
        Public Property CustomerServieIssueRelatedID As Integer?
        Public Property Description As String
        Public Property IncidentDate As Date
        Public Property InvestigationID As Integer?
        Public Property IsCivilRightsIssue As Boolean
        Public Property IsConfidential As Boolean
        Public Property ReportedByAnonymous As String
        Public Property ResolutionDate As Date?
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property TargetResolutionDate As Date?
        Public Property ctCustomerServiceIssueStatusID As Integer
        Public Property lkCustomerServiceIssueResolutionTypeID As Integer?
        Public Property lkCustomerServiceIssueTypeID As Integer

    End Class

End Namespace
