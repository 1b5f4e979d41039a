' Holds one customer service issue as a flat set of auto-implemented properties with no logic of
' its own. Dates are kept as strings, and the parties who reported the issue or are its subject
' are spread across several optional ID fields.
Imports System.Web
Public Class CustomerServiceIssueVM
    Inherits ViewModelBase

    ''' <summary>
    ''' The constructor does nothing, so strings and nullable IDs start as Nothing, flags as False
    ''' and integer IDs as 0.
    ''' </summary>
    Public Sub New()


    End Sub

    Public Property ID As Integer
    Public Property IssueID As Integer?
    Public Property CustomerServieIssueRelatedID As Integer?
    ''' <summary>
    ''' This string and IsCivilRightIssue are set independently, and nothing here keeps them in
    ''' step; the same holds for Confidentiality and IsConfidential.
    ''' </summary>
    Public Property CivilRightIndicator As String
    Public Property IsCivilRightIssue As Boolean
    ''' <summary>
    ''' These dates are plain strings, with no parsing or format check in this class.
    ''' </summary>
    Public Property IssueCreationDate As String
    Public Property IncidentDate As String
    Public Property TargetResolutionDate As String
    Public Property ResolutionDate As String
    Public Property IssueType As String
    Public Property IssueSource As String
    Public Property Status As String
    Public Property IssueReportedBy As String
    Public Property IssueReportedAbout As String
    Public Property Confidentiality As String
    Public Property CreatedBy As String
    Public Property IsConfidential As Boolean
    Public Property IssueAssignmentID As Integer?
    Public Property CreateCaseFile As Boolean
    Public Property Comment As String
    Public Property Description As String
    Public Property IssueTypeID As Integer
    Public Property IssueStatusID As Integer
    ''' <summary>
    ''' Nothing here ensures that only one reported-by ID, Other text or the Anonymous flag is set.
    ''' </summary>
    Public Property IssueReportedByFamilyID As Integer?
    Public Property IssueReportedByVendorID As Integer?
    Public Property IssueReportedByWICStaffID As Integer?
    Public Property IssueReportedByOther As String
    Public Property IssueReportedByAnonymous As Boolean
    Public Property IssueReportedAboutFamilyID As Integer?
    Public Property IssueReportedAboutVendorID As Integer?
    Public Property IssueReportedAboutWicStaffID As Integer?
    Public Property IssueReportedAboutStateID As Integer?
    Public Property IssueReportedAboutLocalAgencyID As Integer?
    Public Property IssueReportedAboutClinicID As Integer?
    Public Property IssueReportedAboutOther As String
    Public Property IssueReportedAboutPolicyAndProcedure As String
    ''' <summary>
    ''' These IDs are not nullable, so 0 is their unset value.
    ''' </summary>
    Public Property ComplainteeID As Integer
    Public Property ComplainerID As Integer
    Public Property CurrentlyAssignedTo As String
    Public Property InvestigationID As Integer?
    Public Property IsAssociatedWithInvestigation As Boolean

End Class
