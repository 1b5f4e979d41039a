Namespace Tormevo.Model

    ''' <summary>
    ''' Customer service issue record, as the view models read it.
    ''' </summary>
    Public Class CustomerServiceIssue
        Inherits ModelBase

        Public Property CommentThreadID As Integer?
        Public Property CustomerServiceIssueAssignment As CustomerServiceIssueAssignment
        Public Property CustomerServiceIssueAssignmentID As Integer?
        Public Property CustomerServiceIssueComplainee As CustomerServiceIssueParty
        Public Property CustomerServiceIssueComplainer As CustomerServiceIssueParty
        Public Property CustomerServiceIssuePartyComplainerID As Integer?
        Public Property CustomerServiceIssuePartyComplainteeID As Integer?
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
        Public Property ctWICTaskPriorityLevelID As Integer?
        Public Property CreateCaseFile As Boolean
        Public Property IssueCreatedDate As Date
        ''' <summary>Display texts of the issue's reporter, subject and assignee, as the search lists show them.</summary>
        Public Property IssueReportedBy As String
        Public Property IssueReportedAbout As String
        Public Property IssueAssignedTo As String
        Public Property CreatedByAppUser As AppUser

        ''' <summary>
        ''' Every shared method below reaches the data layer through this helper, which asks the
        ''' factory on each call instead of holding a service, so the service used is chosen in one
        ''' place.
        ''' </summary>
        Private Shared Function Service() As ICommonDataService
            Return DataServicesFactory.GetCommonDataservice()
        End Function

        Public Shared Function GetCustomerServiceIssueByID(ID As Integer) As CustomerServiceIssue
            Return Service().GetCustomerServiceIssueByID(ID)
        End Function

        ''' <summary>Saves the issue; returns it as saved (with its ID).</summary>
        Public Shared Function InsertOrUpdateCustomerServiceIssue(Issue As CustomerServiceIssue) As CustomerServiceIssue
            ' This method assigns nothing to Issue itself (unlike ComplianceBuy.Save, which sets
            ' its own ID), so callers should keep the returned object to get the ID.
            Return Service().InsertOrUpdateCustomerServiceIssue(Issue)
        End Function

        ''' <summary>The page of matching issues that the criteria's StartRecord, RecordsPerPage and Sort ask for.</summary>
        Public Shared Function SearchCustomerServiceIssue(Criteria As CustomerServiceIssueSearchCriteria) As List(Of CustomerServiceIssue)
            ' Use it with GetCustomerServiceIssueCount and the same criteria to page. For example,
            ' a count of 45 with RecordsPerPage 20 gives three pages, and the third starts at
            ' StartRecord 41.
            Return Service().SearchCustomerServiceIssues(Criteria)
        End Function

        ''' <summary>
        ''' Counts all matches and ignores the page, so one criteria object can serve both this
        ''' count and the page query.
        ''' </summary>
        Public Shared Function GetCustomerServiceIssueCount(Criteria As CustomerServiceIssueSearchCriteria) As Integer
            Return Service().GetCustomerServiceIssueCount(Criteria)
        End Function

        ''' <summary>The issues with the same reporter, or about the same subject, that a new issue may be associated with.</summary>
        Public Shared Function GetCustomerServiceIssueToBeAssociated(ReportedByFamilyID As Integer?, ReportedByVendorID As Integer?, ReportedByWICStaffID As Integer?, ReportedByOther As String, ReportedByAnonymouse As Boolean, ReportedAboutFamilyID As Integer?, ReportedAboutVendorID As Integer?, ReportedAboutWICStaffID As Integer?, ReportedAboutOther As String, ReportedAboutPolicyAndProcedure As String, ReportedAboutStateID As Integer?, ReportedAboutLocalAgencyID As Integer?, ReportedAboutClinicID As Integer?) As List(Of CustomerServiceIssue)
            ' Only the reporter and subject values are filled in. The Is... flags stay False,
            ' StartRecord and RecordsPerPage stay 0, and Sort stays Nothing; the service decides
            ' what those defaults mean.
            Dim c As New CustomerServiceIssueSearchCriteria With {
                .ReportedByFamilyID = ReportedByFamilyID, .ReportedbyVendorID = ReportedByVendorID, .ReportedByWICStaffID = ReportedByWICStaffID,
                .ReportedByOther = ReportedByOther, .ReportedByAnonymouse = ReportedByAnonymouse,
                .ReportedAboutFamilyID = ReportedAboutFamilyID, .ReportedAboutVendorID = ReportedAboutVendorID, .ReportedAboutWICStaffID = ReportedAboutWICStaffID,
                .ReportedAboutOther = ReportedAboutOther, .ReportedAboutPolicyAndProcedure = ReportedAboutPolicyAndProcedure,
                .ReportedAboutStateID = ReportedAboutStateID, .ReportedAboutLocalAgencyID = ReportedAboutLocalAgencyID, .ReportedAboutClinicID = ReportedAboutClinicID}
            ' This is the same search as SearchCustomerServiceIssue, so the matching rules for
            ' associating an issue are whatever that search applies.
            Return Service().SearchCustomerServiceIssues(c)
        End Function

        Public Shared Function GetPersonByID(AppUserID As Integer) As AppUser
            ' This goes through the common data service's GetAppUserByID. The GetPersonByID of
            ' CustomerServiceIssueAssignment and ComplianceBuy use the security data service's
            ' GetUser instead.
            Return Service().GetAppUserByID(AppUserID)
        End Function

        ''' <summary>The vendor of that WIC ID, without its related records; Nothing when there is none.</summary>
        Public Shared Function GetVendorOnlyByWicID(WicID As String) As Vendor
            Return Service().GetVendorOnlyByWicID(WicID)
        End Function

        Public Shared Function GetAppRoles() As List(Of AppRole)
            ' The roles, local agencies and clinics listed by these three lookups match the kinds
            ' of ID that a CustomerServiceIssueAssignment holds.
            Return Service().GetAppRoles()
        End Function

        Public Shared Function GetLocalAgencies() As List(Of LocalAgency)
            Return Service().GetLocalAgencies()
        End Function

        Public Shared Function GetAllClinics() As List(Of Clinic)
            Return Service().GetAllClinics()
        End Function

    End Class

End Namespace
