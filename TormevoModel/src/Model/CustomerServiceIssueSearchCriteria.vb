Namespace Tormevo.Model

    ''' <summary>
    ''' Customer service issue search criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class CustomerServiceIssueSearchCriteria

        ''' <summary>Paging: first row (from 1), rows per page and the sort string.</summary>
        Public Property StartRecord As Integer
        ''' <summary>
        ''' Combined with StartRecord, which counts from 1, StartRecord 21 and RecordsPerPage 10 ask
        ''' for rows 21 to 30.
        ''' </summary>
        Public Property RecordsPerPage As Integer
        Public Property Sort As String
        Public Property IssueID As Integer?
        ''' <summary>
        ''' Ties to CustomerServiceIssue.IsConfidential.
        ''' </summary>
        Public Property ShowConfidentialIssues As Boolean
        ''' <summary>
        ''' Each Start and End pair below bounds one of the issue's dates: creation, incident or
        ''' target resolution.
        ''' </summary>
        Public Property IssueCreationStartDate As Date?
        Public Property IssueCreationEndDate As Date?
        Public Property IncidentStartDate As Date?
        Public Property IncidentEndDate As Date?
        Public Property TargetResolutionStartDate As Date?
        Public Property TargetResolutionEndDate As Date?
        ''' <summary>
        ''' Unlike the pairs above, resolution is matched by one date rather than a range.
        ''' </summary>
        Public Property ResolutionDate As Date?
        Public Property ResolutionReasonID As Integer?
        Public Property IssueTypeID As Integer?
        Public Property IssueStatusID As Integer?
        ''' <summary>
        ''' The three assignment flags with their IDs mirror the three location IDs of
        ''' CustomerServiceIssueAssignment.
        ''' </summary>
        Public Property AssignedToRoleID As Integer?
        Public Property IsAssignedToStateOffice As Boolean
        Public Property StateID As Integer?
        Public Property IsAssignedToLocalAgency As Boolean
        Public Property LocalAgencyID As Integer?
        Public Property IsAssignedToClinic As Boolean
        Public Property ClinicID As Integer?
        ''' <summary>
        ''' Each reporter filter is a flag paired with its value.
        ''' GetCustomerServiceIssueToBeAssociated sets only the values.
        ''' </summary>
        Public Property IsReportedByFamily As Boolean
        Public Property ReportedByFamilyID As Integer?
        Public Property IsReportedByVendor As Boolean
        Public Property ReportedbyVendorID As Integer?
        Public Property IsReportedByWICStaff As Boolean
        Public Property ReportedByWICStaffID As Integer?
        Public Property IsReportedByOther As Boolean
        Public Property ReportedByOther As String
        ''' <summary>
        ''' Has no value beside it; it is itself the filter.
        ''' </summary>
        Public Property ReportedByAnonymouse As Boolean
        ''' <summary>
        ''' The subject pairs mirror the fields of CustomerServiceIssueParty.
        ''' </summary>
        Public Property IsReportedAboutFamily As Boolean
        Public Property ReportedAboutFamilyID As Integer?
        Public Property IsReportedAboutVendor As Boolean
        Public Property ReportedAboutVendorID As Integer?
        Public Property IsReportedAboutWICStaff As Boolean
        Public Property ReportedAboutWICStaffID As Integer?
        Public Property IsReportedAboutOther As Boolean
        Public Property ReportedAboutOther As String
        Public Property IsReportedAboutPolicyAndProcedure As Boolean
        Public Property ReportedAboutPolicyAndProcedure As String
        Public Property IsReportedAboutStateAgency As Boolean
        Public Property ReportedAboutStateID As Integer?
        Public Property IsReportedAboutLocalAgency As Boolean
        Public Property ReportedAboutLocalAgencyID As Integer?
        Public Property IsReportedAboutClinic As Boolean
        Public Property ReportedAboutClinicID As Integer?
        ''' <summary>
        ''' Has no ID of its own beside the state, local agency and clinic pairs above.
        ''' </summary>
        Public Property IsReportedAboutLocation As Boolean
    End Class

End Namespace
