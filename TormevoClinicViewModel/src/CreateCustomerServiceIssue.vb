' Backs the screen that creates, edits and views a customer service issue: the reporting party,
' the subject, the type, status and dates, plus comments and scanned documents, saved together in
' one transaction. The constructors choose a start path: a blank issue, an issue summarised as a
' CustomerServiceIssueVM, or an issue loaded by ID, which is turned into that summary and passed
' through the same loader. A party comes either from a typed ID resolved in a property setter or
' from a search popup, and both routes leave its database ID in m_ReportedByID or
' m_ReportedAboutID. Saving validates, may ask for a resolution reason, and then inserts or
' updates the records.
Imports Tormevo.Model.StringEnums
Imports Tormevo.Model.Enums
Imports Tormevo.Model
Imports Tormevo.Model.TormevoLinq
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Framework.Security
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework.Attributes
Imports Tormevo.Clinic.ModelValidation

''' <summary>
''' Setters in this class lean on ViewModelBase members such as ClearValidationErrors,
''' AddValidationError, IsValidationErrorSummaryVisible, PageIsDirty and RaisePropertyChanged. Most
''' edits therefore clear the field's stale error, store the value, mark the page dirty and notify
''' the view, in that order.
''' </summary>
Public Class CreateCustomerServiceIssue
    Inherits ViewModelBase

#Region "Enums"
    ''' <summary>
    ''' Compared with each configured issue type's IssueTypeCategory to narrow the type list. Each
    ''' reported-about choice keeps its own category plus CivilRight, so a civil-rights type stays
    ''' selectable whatever the issue is about.
    ''' </summary>
    Public Enum IssueTypeCategory
        <StringEnumValue("Civil Right")> CivilRight = 0
        <StringEnumValue("Family")> Family = 1
        <StringEnumValue("WICStaff")> WICStaff = 2
        <StringEnumValue("Vendor")> Vendor = 3
        <StringEnumValue("Policy And Procedure")> PolicyAndProcedure = 4
        <StringEnumValue("Other")> Other = 5
        <StringEnumValue("Location")> Location = 6
    End Enum

    ''' <summary>
    ''' A family's PreferredMethodOfContactID, as the contact-method and address properties read it.
    ''' </summary>
    Public Enum PreferredMethodOfContact
        <StringEnumValue("Mail")> Mail = 1
        <StringEnumValue("Email")> Email = 2
        <StringEnumValue("Phone")> Phone = 3
        <StringEnumValue("No Contact")> NoContact = 4
    End Enum

    ''' <summary>
    ''' These values are compared directly with the status IDs from configuration and the stored
    ''' ctCustomerServiceIssueStatusID, so they must match them.
    ''' </summary>
    Public Enum IssueStatus
        <StringEnumValue("Open")> Open = 1
        <StringEnumValue("In Progress")> InProgress = 2
        <StringEnumValue("Closed Invalid")> ClosedInvalid = 3
        ''' <summary>
        ''' Resolved is the status that opens the resolution-reason popup on save and stamps
        ''' ResolutionDate with today. On update, both Resolved and ClosedInvalid close the issue's
        ''' WIC task, and an issue loaded with either status opens with editing locked.
        ''' </summary>
        <StringEnumValue("Resolved")> Resolved = 4
    End Enum
#End Region

#Region "Fields"
    ''' <summary>
    ''' The IsLocation* setters leave at most one of these three scope flags True: choosing one
    ''' clears the other two. Save reads them in the order state-wide, local agency, clinic.
    ''' </summary>
    Private m_IsLocationClinic As Boolean = False
    Private m_IsLocationLocalAgency As Boolean = False
    Private m_IsLocationStateWide As Boolean = False
    ''' <summary>
    ''' The signed-in user's state agencies, local agencies and clinics, wrapped as view models.
    ''' GetAllClinicWorkLocationForUser fills all three together, and choosing a location scope
    ''' reloads that scope's list. Reported-about labels and stored location IDs are matched only
    ''' against these lists.
    ''' </summary>
    Private m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private m_AllClinicsForUser As List(Of ClinicVM)
    Private m_LocalAgencies As List(Of LocalAgencyVM)
    Private m_Clinics As List(Of ClinicVM)
    ''' <summary>
    ''' Only the entry that matches the current location flag is read on save; choosing a scope
    ''' resets the other two to Nothing.
    ''' </summary>
    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_SelectedClinic As ClinicVM
    Private m_Header As String
    ''' <summary>
    ''' The issue that gets saved. IsNewCustomerServiceIssue is derived from its ID. That ID decides
    ''' between insert and update and whether the party radio setters still respond.
    ''' </summary>
    Private m_CustomerServiceIssueModel As Model.CustomerServiceIssue
    ''' <summary>
    ''' The summary the form was filled from, kept so that InitializeTwo can read the stored party
    ''' IDs and reload the full model by ID.
    ''' </summary>
    Private m_ExistingCustomerServiceIssue As CustomerServiceIssueVM
    ''' <summary>
    ''' Group flags for the two party sections. The party-kind setters flip them to opposite values,
    ''' and their own setters clear the matching validation error and mark the page dirty.
    ''' </summary>
    Private m_IsReportedBy As Boolean
    Private m_IsReportedAbout As Boolean
    ''' <summary>
    ''' Two instances of each search kind keep the reported-by and reported-about popups apart. Each
    ''' has its own results and its own selection handler, and InitializeOne attaches those handlers
    ''' to these exact instances.
    ''' </summary>
    Private m_CustomerServiceReportedByFamilySearch As New CustomerServiceFamilySearch(True)
    Private m_CustomerServiceReportedByVendorSearch As New CustomerServiceVendorSearch(True)
    Private m_CustomerServiceReportedByWICStaffSearch As New CustomerServiceAppUserSearch()
    Private m_CustomerServiceReportedAboutFamilySearch As New CustomerServiceFamilySearch(False)
    Private m_CustomerServiceReportedAboutVendorSearch As New CustomerServiceVendorSearch(False)
    Private m_CustomerServiceReportedAboutWICStaffSearch As New CustomerServiceAppUserSearch()
    Private m_SelectedReportedByFamily As Model.Family
    Private m_SelectedReportedByWICStaff As AppUserVM
    Private m_SelectedReportedByVendor As Model.Vendor
    Private m_SelectedReportedAboutFamily As Model.Family
    Private m_SelectedReportedAboutWICStaff As AppUserVM
    Private m_SelectedReportedAboutVendor As Model.Vendor
    ''' <summary>
    ''' Text shown in the ID boxes. For a vendor it is rewritten after lookup to the WicId when the
    ''' vendor is authorized and to the ApplicationId otherwise, so it can differ from what was
    ''' typed.
    ''' </summary>
    Private m_SelectedReportedByWICID As String
    Private m_SelectedReportedByWICStaffUserName As String
    Private m_SelectedReportedByVendorID As String
    Private m_SelectedReportedAboutWICID As String
    Private m_SelectedReportedAboutWICStaffUserName As String
    Private m_SelectedReportedAboutVendorID As String
    Private m_ReportedByOther As String
    ''' <summary>
    ''' Database ID of the chosen reporting party, whatever its kind. Save writes it to FamilyID,
    ''' VendorID or AppUserID according to the m_IsReportedBy* flag, so the flag, not the ID,
    ''' decides which column receives it.
    ''' </summary>
    Private m_ReportedByID As Integer
    ''' <summary>
    ''' Same role as m_ReportedByID for the subject of the issue. Save also passes it as the vendor
    ''' ID when the investigation link is applied on insert.
    ''' </summary>
    Private m_ReportedAboutID As Integer
    Private m_ReportedAboutOther As String
    Private m_ReportedAboutPolicyAndProcedure As String
    Private m_IsVisisble As Boolean
    Private m_IsRaisedFromEventHandler As Boolean
    ''' <summary>
    ''' Reporter kinds kept mutually exclusive by the IsReportedBy* setters. Anonymous means save
    ''' writes no complainer party row at all.
    ''' </summary>
    Private m_IsReportedByFamily As Boolean
    Private m_IsReportedByVendor As Boolean
    Private m_IsReportedByWicStaff As Boolean
    Private m_IsReportedByOther As Boolean
    Private m_IsReportedByAnonymous As Boolean
    ''' <summary>
    ''' Subject kinds kept mutually exclusive by the IsReportedAbout* setters. Each of those setters
    ''' also rebuilds m_IssueTypes for its category.
    ''' </summary>
    Private m_IsReportedAboutFamily As Boolean
    Private m_IsReportedAboutVendor As Boolean
    Private m_IsReportedAboutWicStaff As Boolean
    Private m_IsReportedAboutOther As Boolean
    Private m_IsReportedAboutLocation As Boolean
    Private m_IsReportedAboutPolicyAndProcedure As Boolean
    Private m_IssueDescription As String
    ''' <summary>
    ''' Configured statuses. A new issue preselects the one named "Open", and a loaded issue
    ''' preselects the one whose ID matches the stored status.
    ''' </summary>
    Private m_IssueStatuses As IList(Of CustomerServiceIssueStatus)
    Private m_SelectedIssueStatus As CustomerServiceIssueStatus
    ''' <summary>
    ''' Issue types narrowed to the chosen subject's category plus CivilRight. It stays Nothing on a
    ''' new issue until a subject kind is picked.
    ''' </summary>
    Private m_IssueTypes As IList(Of CustomerServiceIssueType)
    Private m_SelectedIssueType As CustomerServiceIssueType
    Private m_IssueIdentifier As Integer
    ''' <summary>
    ''' Creation, incident and target dates are cross-checked in their setters: the incident may not
    ''' be after creation, and the target may not be before the incident.
    ''' </summary>
    Private m_IssueCreationDate As Nullable(Of Date)
    Private m_IncidentDate As Nullable(Of Date)
    Private m_TargetResolutionDate As Nullable(Of Date)
    Private m_IssueSource As String
    Private m_IsConfidential As Boolean
    Private m_IsAssignIssueButtonVisisble As Boolean
    ''' <summary>
    ''' Popups are created fresh by the command handlers and by OnSave; the view reaches them
    ''' through their properties once change notification is raised.
    ''' </summary>
    Private m_CustomerServiceIssueAssignmentPopup As CustomerServiceIssueAssignmentPopup
    Private m_AssociateCustomerServiceIssuePopup As AssociateCustomerServiceIssuePopup
    Private m_ResolutionReasonPopup As ResolutionReasonPopup
    Private m_ReportedBySearchName As String
    Private m_ReportedAboutSearchName As String
    ''' <summary>
    ''' Goes False when the stored status is Resolved or Closed Invalid. It then locks the issue
    ''' type list, the comment box and the investigation checkbox through the properties that read
    ''' it.
    ''' </summary>
    Private m_IsIssueUnResolved As Boolean
    ''' <summary>
    ''' On a new issue this stays False until a subject kind supplies a type list.
    ''' IsIssueTypeEnabled also reports False for any issue that is no longer unresolved.
    ''' </summary>
    Private m_IsIssueTypeEnabled As Boolean
    ''' <summary>
    ''' State of the "associate with investigation" checkbox.
    ''' AssociateReportedAboutVendorWithInvestigation applies it during save.
    ''' </summary>
    Private m_IsVendorAssociatedWithInvestigation As Boolean
    ''' <summary>
    ''' Set only by the ID-based constructor. When present, cancel and update-save navigate to that
    ''' VendorInvestigation view instead of publishing a plain back navigation.
    ''' </summary>
    Private m_InvestigationID As Nullable(Of Integer)
    ''' <summary>
    ''' Display text of the current assignee. It is loaded from the summary and replaced by
    ''' RefreshAssignButtonContent after an assignment is saved.
    ''' </summary>
    Private m_CurrentlyIssueAssignedTo As String
    Private m_AuditDetailsVM As AuditDetails

    ''' <summary>
    ''' One message box view model handed to each assignment popup, so the page and the popup bind
    ''' to the same instance.
    ''' </summary>
    Private m_MessageboxVM As MessageBoxVM = New MessageBoxVM()
    ''' <summary>
    ''' Holds the scanner and scanned-list dialogs. OnCancel reads its PageIsDirty so unsaved scans
    ''' count as page changes.
    ''' </summary>
    Private m_ScanningDialogsVM As New ScanningDialogsControlVM()

    ''' <summary>
    ''' Created on first read of ThreadedCommentsVM rather than in a constructor.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Starts a blank issue on a fresh model, which IsNewCustomerServiceIssue treats as new while
    ''' its ID is 0. InitializeOne then sets dates, access, the default status and the search
    ''' handlers.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Initialize object
        Me.CustomerServiceIssueModel = New Model.CustomerServiceIssue

        ' A new issue starts editable; only InitializeTwo can lower this flag, and it does so from
        ' a stored status.
        m_IsIssueUnResolved = True
        m_IsIssueTypeEnabled = False

        ' Set Header
        m_Header = "New Customer Service Issue"

        ' Set help link
        Me.HelpLink = Help.Maintain_Customer_Service_Issues

        ' Runs after the model exists, so any property read during initialisation that checks
        ' IsNewCustomerServiceIssue sees a model.
        InitializeOne()
    End Sub

    ''' <summary>
    ''' Opens an issue already summarised in a CustomerServiceIssueVM; InitializeTwo reloads the
    ''' full model by that summary's ID and fills the form from both.
    ''' </summary>
    Public Sub New(ByVal CustomerServiceIssue As CustomerServiceIssueVM)
        MyBase.New()

        ' Set help link
        Me.HelpLink = Help.Maintain_Customer_Service_Issues
        ' Unlike the other two constructors, this path does not call
        ' GetAllClinicWorkLocationForUser first. The user's location lists load on demand through
        ' StateAgencies or the IsLocation* setters that InitializeTwo uses.
        InitializeTwo(CustomerServiceIssue)
    End Sub

    ' Added to support redirect from Vendor address in Vendor Investigation:
    Public Sub New(ByVal CustomerServiceIssueID As Integer, ByVal InvestigationID As Nullable(Of Integer))
        ' Opens an issue by its ID, for example when arriving from a vendor investigation. The
        ' investigation ID is kept so that leaving the page returns to that investigation.
        MyBase.New()

        ' Set help link
        Me.HelpLink = Help.Maintain_Customer_Service_Issues
        ' Only a supplied investigation ID is stored; without one, m_InvestigationID keeps no
        ' value and the page leaves through back navigation.
        If InvestigationID.HasValue Then
            m_InvestigationID = New Nullable(Of Integer)(InvestigationID.Value)
        End If
        ' InitializeThree builds the summary from the loaded model and then hands it to
        ' InitializeTwo, so this path ends up in the same state as the summary constructor.
        InitializeThree(CustomerServiceIssueID)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Built on first read. If the model already points at a comment thread, the view model is
    ''' created around a CommentThread carrying only that ID; otherwise it starts with no thread,
    ''' and save copies the new thread's ID onto the model. Save works on the backing field, so it
    ''' relies on this getter having run first.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If (m_ThreadedCommentsVM Is Nothing) Then
                If (m_CustomerServiceIssueModel IsNot Nothing) AndAlso (m_CustomerServiceIssueModel.CommentThreadID.HasValue = True) Then
                    'We have a comment thread.
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_CustomerServiceIssueModel.CommentThreadID.Value})
                Else
                    'We do not have an existing comment thread.
                    m_ThreadedCommentsVM = New ThreadedComments
                End If

                ' Reset after construction so that loading an existing thread does not count as an
                ' edit; only later comment events can make the page dirty.
                m_ThreadedCommentsVM.PageIsDirty = False
                ' Listen for comment thread being updated
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                ' Adding, editing and deleting comments all go to one handler, which only copies
                ' the dirty state across.
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property
    ''' <summary>
    ''' Copies the comment control's dirty state up to the page after a comment change. A clean
    ''' comment control leaves the page flag as it was, so this handler cannot clear dirtiness set
    ''' by other fields.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal CommentItem As CommentItem)
        If (m_ThreadedCommentsVM IsNot Nothing) Then
            If (m_ThreadedCommentsVM.PageIsDirty) Then
                PageIsDirty = True
            Else
                PageIsDirty = PageIsDirty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised at the end of save, after the transaction has completed and the dirty flag has been
    ''' cleared.
    ''' </summary>
    Public Event SetReRunSearchFlag()
    ''' <summary>
    ''' Creator's display name copied from the summary; IsCreatedByVisible is True only when it is
    ''' not empty.
    ''' </summary>
    Public Property CreatedBy As String
    ''' <summary>
    ''' Caption text set by InitializeTwo from whether an assignment or related issue exists, and by
    ''' the Refresh* methods after a popup saves.
    ''' </summary>
    Public Property AssignButtonContent As String
    Public Property AssociateButtonContent As String
    Private m_PageReadOnly As Boolean
    ''' <summary>
    ''' The getter reports m_PageReadOnly, which the Initialize methods derive from the user's
    ''' update access. A confidential issue also needs confidential access.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return m_PageReadOnly
        End Get
        Set(value As Boolean)
            ' The setter passes the value to the base class; the getter keeps returning the
            ' access-derived field.
            MyBase.PageIsReadOnly = value
        End Set
    End Property

#Region "Bindable Properties"

    ''' <summary>
    ''' Caption for the reported-by search button. The party-kind setters write the field directly,
    ''' so their own notification has to refresh it.
    ''' </summary>
    Public Property ReportedBySearchName As String
        Get
            Return m_ReportedBySearchName
        End Get
        Set(value As String)
            m_ReportedBySearchName = value
            RaisePropertyChanged("ReportedBySearchName")
        End Set
    End Property

    ''' <summary>
    ''' Filled by InitializeAuditDetails with the stored creation and last-modification details; a
    ''' new issue leaves it Nothing.
    ''' </summary>
    Public Property AuditDetailsVM() As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    Public Property ReportedAboutSearchName As String
        Get
            Return m_ReportedAboutSearchName
        End Get
        Set(value As String)
            m_ReportedAboutSearchName = value
            RaisePropertyChanged("ReportedAboutSearchName")
        End Set
    End Property

    ' Page header
    Public Property Header() As String
        Get
            Return m_Header
        End Get
        Set(ByVal value As String)
            m_Header = value
        End Set
    End Property

    ''' <summary>
    ''' Backs the checkbox that links the reported-about vendor to an investigation case. Nothing is
    ''' saved here; the flag is applied during save.
    ''' </summary>
    Public Property IsVendorAssociatedWithInvestigation As Boolean
        Get
            Return m_IsVendorAssociatedWithInvestigation
        End Get
        Set(ByVal value As Boolean)
            ' Checking the box is refused for a vendor whose current authorization status is not
            ' Authorized: a message names the vendor ID and the flag stays False. This reads
            ' m_SelectedReportedAboutVendor without a null test, and relies on
            ' IsAssociateCheckBoxEnabled being True only while such a vendor is selected.
            ' Unchecking is always accepted.
            If (value = True) Then
                If (m_SelectedReportedAboutVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized) Then
                    'Do not allow an unauthorized vendor to be associated with a Vendor Investigation.
                    m_IsVendorAssociatedWithInvestigation = value
                Else
                    'Unauthorized vendor - display message as to why the checkbox cannot be checked.
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.InformationalMessages.UnauthorizedVendorToInvestigation, m_SelectedReportedAboutVendorID)
                    ShowMessageBox(msg, "Unauthorized Vendor", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_IsVendorAssociatedWithInvestigation = False
                End If
            Else
                m_IsVendorAssociatedWithInvestigation = value
            End If
            ' Raised even when the request was refused, so a bound checkbox drops back to
            ' unchecked.
            Me.RaisePropertyChanged("IsVendorAssociatedWithInvestigation")
        End Set
    End Property

    'Gets whether current Customer Service Issue is existing or new one.
    Public ReadOnly Property IsNewCustomerServiceIssue As Boolean
        Get
            ' A missing model also counts as new. An ID of 0 means no stored row has been returned
            ' for the model yet, so save takes the insert path.
            If m_CustomerServiceIssueModel Is Nothing Then Return True
            If m_CustomerServiceIssueModel.ID = 0 Then Return True
            Return False
        End Get
    End Property

    'Checks if the Customer Service Issue is new one.
    Public ReadOnly Property AllowConfidentialIssues As Boolean
        Get
            ' Equals IsNewCustomerServiceIssue, so the confidential choice is True only for an
            ' issue that has not yet been stored.
            If IsNewCustomerServiceIssue Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The text is not trimmed, so a description of spaces passes the String.IsNullOrEmpty rule in
    ''' Validate.
    ''' </summary>
    Public Property IssueDescription() As String
        Get
            Return m_IssueDescription
        End Get
        Set(ByVal value As String)
            ' The stale error is cleared first, so the next Validate is the only thing that can
            ' show a description error again.
            ClearValidationErrors("IssueDescription")
            m_IssueDescription = value
            PageIsDirty = True
        End Set
    End Property

    Public Property IsReportedBy As Boolean
        Get
            Return m_IsReportedBy
        End Get
        Set(value As Boolean)
            ' Only turning the flag on clears its error; turning it off leaves any error from the
            ' last Validate in place.
            If value = True Then ClearValidationErrors("IsReportedBy")
            m_IsReportedBy = value
            PageIsDirty = True
            RaisePropertyChanged("IsReportedBy")
        End Set
    End Property

    Public Property IsReportedAbout As Boolean
        Get
            Return m_IsReportedAbout
        End Get
        Set(value As Boolean)
            ' Mirrors IsReportedBy for the subject section; the reported-about setters turn this
            ' on while turning IsReportedBy off.
            If value = True Then ClearValidationErrors("IsReportedAbout")
            m_IsReportedAbout = value
            PageIsDirty = True
            RaisePropertyChanged("IsReportedAbout")
        End Set
    End Property

    ''' <summary>
    ''' Replaced after each InsertOrUpdateCustomerServiceIssue call with the returned model, so its
    ''' ID stays current after the first save.
    ''' </summary>
    Public Property CustomerServiceIssueModel() As Model.CustomerServiceIssue
        Get
            Return m_CustomerServiceIssueModel
        End Get
        Set(ByVal value As Model.CustomerServiceIssue)
            m_CustomerServiceIssueModel = value
        End Set
    End Property

    ''' <summary>
    ''' The negation of IsNewCustomerServiceIssue, exposed for bindings that need the positive form.
    ''' </summary>
    Public ReadOnly Property IsSavedOrExistingIssue As Boolean
        Get
            Return Not Me.IsNewCustomerServiceIssue
        End Get
    End Property

    ''' <summary>
    ''' Copied onto the model only on the insert path of save.
    ''' </summary>
    Public Property IsConfidential() As Boolean
        Get
            Return m_IsConfidential
        End Get
        Set(ByVal value As Boolean)
            m_IsConfidential = value
            PageIsDirty = True
        End Set
    End Property

    Public Property TargetResolutionDate As Nullable(Of Date)
        Get
            Return m_TargetResolutionDate
        End Get
        Set(value As Nullable(Of Date))
            ' The error is cleared and then re-checked, so it reflects only the newest value. A
            ' target before the incident, for example an incident on day 10 and a target on day 8,
            ' adds TargetIncidentDate and shows the summary. An empty value on either side skips
            ' the check.
            ClearValidationErrors("TargetResolutionDate")
            m_TargetResolutionDate = value

            If m_IncidentDate.HasValue AndAlso m_TargetResolutionDate.HasValue Then
                If m_TargetResolutionDate.Value < m_IncidentDate.Value Then
                    AddValidationError("TargetResolutionDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetIncidentDate, MessageType.Erratum)
                    Me.IsValidationErrorSummaryVisible = True
                End If
            End If

            PageIsDirty = True
            RaisePropertyChanged("TargetResolutionDate")
        End Set
    End Property

    Public Property IncidentDate As Nullable(Of Date)
        Get
            ' Reading an unset incident date stores TormevoDateTime.Now in the field, so the
            ' getter itself can change state. Code that later tests m_IncidentDate.HasValue sees a
            ' value once the view has read this property.
            If Not m_IncidentDate.HasValue Then m_IncidentDate = New Nullable(Of Date)(TormevoDateTime.Now)
            Return m_IncidentDate
        End Get
        Set(value As Nullable(Of Date))
            ' The error is cleared first so that a corrected date removes an earlier "after
            ' creation" error.
            ClearValidationErrors("IncidentDate")
            m_IncidentDate = value

            ' The check and the target recalculation run only when both dates are present. Without
            ' a creation date the incident is stored as given and the target is left unchanged.
            If m_IncidentDate.HasValue AndAlso m_IssueCreationDate.HasValue Then
                If (m_IncidentDate.Value > m_IssueCreationDate.Value) Then
                    AddValidationError("IncidentDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentDateExceed, MessageType.Erratum)
                    Me.IsValidationErrorSummaryVisible = True
                Else
                    ' The target goes through its own setter, so its check and dirty flag run as
                    ' well. It is set to the incident plus 30 days and then overwritten with plus
                    ' 10 for a civil-rights type: an incident on day 5 gives day 35, or day 15.
                    Me.TargetResolutionDate = New Nullable(Of Date)(m_IncidentDate.Value.AddDays(30))
                    If Me.m_SelectedIssueType IsNot Nothing Then
                        ' The type match is a case-insensitive substring test on the type's name,
                        ' the same test save uses to set the civil-rights flags.
                        If Me.m_SelectedIssueType.Name.ToLower.Contains("civil right") Then
                            Me.TargetResolutionDate = New Nullable(Of Date)(m_IncidentDate.Value.AddDays(10))
                        End If
                    End If

                End If
            End If

            PageIsDirty = True
            RaisePropertyChanged("IncidentDate")
        End Set
    End Property

    Public Property IssueCreationDate As Nullable(Of Date)
        Get
            Return m_IssueCreationDate
        End Get
        Set(value As Nullable(Of Date))
            ' Repeats the incident-after-creation check from this side. A valid order clears the
            ' IncidentDate error, so fixing either date removes the message. Unlike the
            ' IncidentDate setter, this one does not recalculate the target.
            ClearValidationErrors("IssueCreationDate")
            m_IssueCreationDate = value

            If m_IncidentDate.HasValue AndAlso m_IssueCreationDate.HasValue Then
                If (m_IncidentDate.Value > m_IssueCreationDate.Value) Then
                    AddValidationError("IncidentDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentDateExceed, MessageType.Erratum)
                    Me.IsValidationErrorSummaryVisible = True
                Else
                    ClearValidationErrors("IncidentDate")
                End If
            End If

            PageIsDirty = True
            ' Both names are raised because the incident field's error state can change here.
            RaisePropertyChanged("IssueCreationDate", "IncidentDate")
        End Set
    End Property

    ''' <summary>
    ''' Set from the stored issue when a summary is loaded and from the saved model after an insert.
    ''' </summary>
    Public Property IssueIdentifier As Integer
        Get
            Return m_IssueIdentifier
        End Get
        Set(value As Integer)
            m_IssueIdentifier = value
            RaisePropertyChanged("IssueIdentifier")
        End Set
    End Property

    Public Property IssueStatuses() As IList(Of CustomerServiceIssueStatus)
        Get
            Return m_IssueStatuses
        End Get
        Set(ByVal value As IList(Of CustomerServiceIssueStatus))
            m_IssueStatuses = value
        End Set
    End Property

    ''' <summary>
    ''' A Resolved selection is what sends OnSave through the resolution-reason popup; the stored
    ''' status only changes once save writes this value to the model.
    ''' </summary>
    Public Property SelectedIssueStatus As CustomerServiceIssueStatus
        Get
            Return m_SelectedIssueStatus
        End Get
        Set(value As CustomerServiceIssueStatus)
            ClearValidationErrors("SelectedIssueStatus")
            m_SelectedIssueStatus = value
            PageIsDirty = True
            RaisePropertyChanged("SelectedIssueStatus")
        End Set
    End Property

    Public Property IssueTypes() As IList(Of CustomerServiceIssueType)
        Get
            Return m_IssueTypes
        End Get
        Set(ByVal value As IList(Of CustomerServiceIssueType))
            m_IssueTypes = value
        End Set
    End Property

    Public Property SelectedIssueType As CustomerServiceIssueType
        Get
            Return m_SelectedIssueType
        End Get
        Set(value As CustomerServiceIssueType)
            ' Picking a type recomputes the target from the stored incident date, 10 days for a
            ' name containing "civil right" and 30 otherwise, even if the target had been edited
            ' by hand. A Nothing selection or a missing incident date leaves the target as it is.
            ClearValidationErrors("SelectedIssueType")
            m_SelectedIssueType = value

            ' Reads the field, not the IncidentDate getter, so an incident date that has never
            ' been set or read does not trigger a recalculation.
            If m_IncidentDate.HasValue Then
                If m_SelectedIssueType IsNot Nothing Then
                    If m_SelectedIssueType.Name.ToLower.Contains("civil right") Then
                        Me.TargetResolutionDate = New Nullable(Of Date)(m_IncidentDate.Value.AddDays(10))
                    Else
                        Me.TargetResolutionDate = New Nullable(Of Date)(m_IncidentDate.Value.AddDays(30))
                    End If
                End If

            End If
            PageIsDirty = True 'Set Page Dirty when the user change the radio button selections 
            RaisePropertyChanged("SelectedIssueType")
        End Set
    End Property

    Public Property ReportedByOther As String
        Get
            Return m_ReportedByOther
        End Get
        Set(value As String)
            ' InitializeTwo also assigns this through the setter, which marks the page dirty;
            ' InitializeTwo resets PageIsDirty at its end for that reason. The same holds for
            ' ReportedAboutOther and ReportedAboutPolicyAndProcedure.
            ClearValidationErrors("ReportedByOther")
            m_ReportedByOther = value
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Free text saved into the complainee row's Other column when the subject kind is Other.
    ''' </summary>
    Public Property ReportedAboutOther As String
        Get
            Return m_ReportedAboutOther
        End Get
        Set(value As String)
            ClearValidationErrors("ReportedAboutOther")
            m_ReportedAboutOther = value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Free text saved into the complainee row's PolicyAndProcedure column when that subject kind
    ''' is chosen.
    ''' </summary>
    Public Property ReportedAboutPolicyAndProcedure As String
        Get
            Return m_ReportedAboutPolicyAndProcedure
        End Get
        Set(value As String)
            ClearValidationErrors("ReportedAboutPolicyAndProcedure")
            m_ReportedAboutPolicyAndProcedure = value
            PageIsDirty = True
        End Set
    End Property


    ''' <summary>
    ''' Selection and cancel handlers were attached to the instances created with the fields; the
    ''' setter only stores the given instance and raises its name.
    ''' </summary>
    Public Property CustomerServiceReportedByFamilySearch As CustomerServiceFamilySearch
        Get
            Return m_CustomerServiceReportedByFamilySearch
        End Get
        Set(value As CustomerServiceFamilySearch)
            m_CustomerServiceReportedByFamilySearch = value
            RaisePropertyChanged("CustomerServiceReportedByFamilySearch")
        End Set
    End Property

    Public Property CustomerServiceReportedByVendorSearch As CustomerServiceVendorSearch
        Get
            Return m_CustomerServiceReportedByVendorSearch
        End Get
        Set(value As CustomerServiceVendorSearch)
            m_CustomerServiceReportedByVendorSearch = value
            RaisePropertyChanged("CustomerServiceReportedByVendorSearch")
        End Set
    End Property

    Public Property CustomerServiceReportedByWICStaffSearch As CustomerServiceAppUserSearch
        Get
            Return m_CustomerServiceReportedByWICStaffSearch
        End Get
        Set(value As CustomerServiceAppUserSearch)
            m_CustomerServiceReportedByWICStaffSearch = value
            RaisePropertyChanged("CustomerServiceReportedByWICStaffSearch")
        End Set
    End Property

    Public Property CustomerServiceReportedAboutFamilySearch As CustomerServiceFamilySearch
        Get
            Return m_CustomerServiceReportedAboutFamilySearch
        End Get
        Set(value As CustomerServiceFamilySearch)
            m_CustomerServiceReportedAboutFamilySearch = value
            RaisePropertyChanged("CustomerServiceReportedAboutFamilySearch")
        End Set
    End Property

    Public Property CustomerServiceReportedAboutVendorSearch As CustomerServiceVendorSearch
        Get
            Return m_CustomerServiceReportedAboutVendorSearch
        End Get
        Set(value As CustomerServiceVendorSearch)
            m_CustomerServiceReportedAboutVendorSearch = value
            RaisePropertyChanged("CustomerServiceReportedAboutVendorSearch")
        End Set
    End Property

    Public Property CustomerServiceReportedAboutWICStaffSearch As CustomerServiceAppUserSearch
        Get
            Return m_CustomerServiceReportedAboutWICStaffSearch
        End Get
        Set(value As CustomerServiceAppUserSearch)
            m_CustomerServiceReportedAboutWICStaffSearch = value
            RaisePropertyChanged("CustomerServiceReportedAboutWICStaffSearch")
        End Set
    End Property

    ''' <summary>
    ''' Resolves a typed family WIC ID only while the reporter kind is Family; for other kinds the
    ''' text is stored as typed. A non-blank ID is looked up through SelectedReportedByFamily, so
    ''' the address and contact properties refresh. The family's ID goes to m_ReportedByID for save.
    ''' </summary>
    Public Property SelectedReportedByWICID As String
        Get
            Return m_SelectedReportedByWICID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedByWICID")
            m_SelectedReportedByWICID = value
            If m_IsReportedByFamily Then
                ' A blank entry skips the lookup, so a family chosen earlier stays selected and
                ' keeps its ID.
                If Len(Trim(m_SelectedReportedByWICID)) > 0 Then
                    SelectedReportedByFamily = Model.Family.GetFamily(m_SelectedReportedByWICID)
                End If
                ' When no family is selected after this step, because the lookup found none or the
                ' box was blank with nothing chosen before, a message names the entered ID and the
                ' text is cleared.
                If IsNothing(m_SelectedReportedByFamily) = False Then
                    m_ReportedByID = m_SelectedReportedByFamily.ID
                Else
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidFamilyID, m_SelectedReportedByWICID)
                    ShowMessageBox(msg, "Invaild Family ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_SelectedReportedByWICID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedByWICID")
        End Set
    End Property

    ''' <summary>
    ''' Resolves a typed vendor ID through GetVendorOnlyByWicID while the reporter kind is Vendor. A
    ''' match stores the vendor's database ID for save and rewrites the box text. With no vendor
    ''' selected afterwards, a message names the entry and the text is cleared.
    ''' </summary>
    Public Property SelectedReportedByVendorID As String
        Get
            Return m_SelectedReportedByVendorID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedByVendorID")
            m_SelectedReportedByVendorID = value
            If m_IsReportedByVendor Then
                ' As with family IDs, a blank entry keeps any vendor chosen before.
                If Len(Trim(m_SelectedReportedByVendorID)) > 0 Then
                    SelectedReportedByVendor = Model.CustomerServiceIssue.GetVendorOnlyByWicID(m_SelectedReportedByVendorID)
                End If
                If IsNothing(m_SelectedReportedByVendor) = False Then
                    m_ReportedByID = m_SelectedReportedByVendor.ID
                    ' Authorized vendors are shown by WicId and all others by ApplicationId, so
                    ' the text shown can differ from the text typed.
                    If (m_SelectedReportedByVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized) Then
                        m_SelectedReportedByVendorID = m_SelectedReportedByVendor.WicId
                    Else
                        m_SelectedReportedByVendorID = m_SelectedReportedByVendor.ApplicationId
                    End If
                Else
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidVendorID, m_SelectedReportedByVendorID)
                    ShowMessageBox(msg, "Invaild Vendor ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_SelectedReportedByVendorID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedByVendorID")
        End Set
    End Property

    Public ReadOnly Property ReportedByFamilyAddress As Model.Address
        Get
            ' The mailing address is shown only when the preferred contact is Mail and one
            ' exists. Every other case falls back to the physical address.
            If (m_SelectedReportedByFamily IsNot Nothing) AndAlso (m_SelectedReportedByFamily.MailingAddress IsNot Nothing) AndAlso (m_SelectedReportedByFamily.PreferredMethodOfContactID = PreferredMethodOfContact.Mail) Then
                Return m_SelectedReportedByFamily.MailingAddress
            ElseIf (m_SelectedReportedByFamily IsNot Nothing) AndAlso (m_SelectedReportedByFamily.PhysicalAddress IsNot Nothing) Then
                Return m_SelectedReportedByFamily.PhysicalAddress
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds the contact line from the family's preferred method. Phone and Email show the
    ''' formatted number or the address, while Mail and No Contact show fixed messages. Phone
    ''' without a primary telephone, Email without an address, an unknown ID or an empty ID all give
    ''' Nothing, so no line is shown.
    ''' </summary>
    Public ReadOnly Property ReportedByFamilyPreferredContactMethod As String
        Get
            If (m_SelectedReportedByFamily IsNot Nothing) AndAlso (m_SelectedReportedByFamily.PreferredMethodOfContactID.HasValue = True) Then
                If (m_SelectedReportedByFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.Phone) AndAlso (m_SelectedReportedByFamily.PrimaryTelephone IsNot Nothing) Then
                    Return String.Format("Preferred Contact Method: {0}", Formatting.US.FormatPhoneNumber(m_SelectedReportedByFamily.PrimaryTelephone.Number))
                ElseIf (m_SelectedReportedByFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.Email) AndAlso (m_SelectedReportedByFamily.EmailAddress IsNot Nothing) Then
                    Return String.Format("Preferred Contact Method: {0}", m_SelectedReportedByFamily.EmailAddress)
                ElseIf (m_SelectedReportedByFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.Mail) Then
                    Return StringTable.CustomerServiceIssue.InformationalMessages.PrimaryContact
                ElseIf (m_SelectedReportedByFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.NoContact) Then
                    Return StringTable.CustomerServiceIssue.InformationalMessages.NoContact
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The vendor supplies its current physical address, which is Nothing when no vendor is
    ''' selected.
    ''' </summary>
    Public ReadOnly Property ReportedByVendorCurrentPhysicalAddress As Model.Address
        Get
            If (m_SelectedReportedByVendor IsNot Nothing) Then
                Return m_SelectedReportedByVendor.CurrentPhysicalAddress
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property IsIssueUnResolved As Boolean
        Get
            Return m_IsIssueUnResolved
        End Get
        Set(value As Boolean)
            m_IsIssueUnResolved = value
            ' Comment editing and the associate checkbox are derived from this flag, so their
            ' names are raised with it.
            Me.RaisePropertyChanged("IsIssueUnResolved", "IsReadOnlyComment", "IsAssociateCheckBoxEnabled")

        End Set
    End Property

    Public Property IsIssueTypeEnabled As Boolean
        Get
            ' A resolved or closed issue overrides the stored flag. InitializeTwo sets
            ' m_IsIssueTypeEnabled True for every existing issue, and this check still keeps the
            ' list locked for closed ones.
            If Not m_IsIssueUnResolved Then
                Return False
            Else
                Return m_IsIssueTypeEnabled
            End If
        End Get

        Set(value As Boolean)
            m_IsIssueTypeEnabled = value
            Me.RaisePropertyChanged("IsIssueTypeEnabled")
        End Set
    End Property

    ''' <summary>
    ''' True only for an unresolved issue whose subject kind is Vendor with a vendor selected.
    ''' IsVendorAssociatedWithInvestigation depends on that vendor being present when the box is
    ''' checked.
    ''' </summary>
    Public ReadOnly Property IsAssociateCheckBoxEnabled As Boolean
        Get
            If Not m_IsIssueUnResolved Then
                Return False
            End If
            If Me.IsReportedAboutVendorNameVisible Then
                Return True
            Else
                Return False
            End If
        End Get


    End Property

    Public ReadOnly Property IsIssueResolved As Boolean
        Get
            ' Read from the stored model, not from the current selection.
            If m_CustomerServiceIssueModel IsNot Nothing Then
                ' Reads the stored model, so a status changed on screen but not yet saved does not
                ' affect it. After save, the returned model supplies the new value.
                If (m_CustomerServiceIssueModel.ctCustomerServiceIssueStatusID = IssueStatus.Resolved) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsIssueClosedInvalid As Boolean
        Get
            If m_CustomerServiceIssueModel IsNot Nothing Then
                ' Read from the stored model.
                If (m_CustomerServiceIssueModel.ctCustomerServiceIssueStatusID = IssueStatus.ClosedInvalid) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Backed by a plain field, so callers that change it raise the change themselves, as
    ''' RefreshAssignButtonContent does.
    ''' </summary>
    Public ReadOnly Property CurrentlyIssueAssignedTo() As String
        Get
            Return m_CurrentlyIssueAssignedTo
        End Get
    End Property

    Public ReadOnly Property IsIssueCurrentlyAssigned As Boolean
        Get
            ' A resolved or closed issue reports no current assignment even if its model still
            ' references one. Otherwise the presence of the loaded assignment object decides.
            If IsIssueResolved OrElse IsIssueClosedInvalid Then
                Return False
            Else
                If m_CustomerServiceIssueModel IsNot Nothing Then
                    If m_CustomerServiceIssueModel.CustomerServiceIssueAssignment IsNot Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Depends only on the assignee text, so an issue that was assigned before it was closed still
    ''' reports True.
    ''' </summary>
    Public ReadOnly Property IsIssuePreviouslyAssigned As Boolean
        Get
            If String.IsNullOrEmpty(m_CurrentlyIssueAssignedTo) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' The creator row is shown only when a creator name was found; InitializeThree leaves it empty
    ''' when the creating user or their person record is missing.
    ''' </summary>
    Public ReadOnly Property IsCreatedByVisible As Boolean
        Get
            If String.IsNullOrEmpty(CreatedBy) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property ResolutionReasonName As String
        Get
            If (m_CustomerServiceIssueModel IsNot Nothing) AndAlso (m_CustomerServiceIssueModel.lkCustomerServiceIssueResolutionTypeID.HasValue) Then
                ' SingleOrDefault gives Nothing when no configured resolution type has the stored
                ' ID, and throws when more than one does.
                Return (From ct_ As CustomerServiceIssueResolutionType In ConfigurationVM.CustomerServiceIssueResolutionTypes _
                                        Where ct_.ID = m_CustomerServiceIssueModel.lkCustomerServiceIssueResolutionTypeID.Value _
                                        Select ct_.Name).SingleOrDefault
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' The name is that of whoever last modified the stored issue, looked up again on each read. If
    ''' the issue is saved again after resolution, the later editor is shown. A missing user or
    ''' person gives an empty string.
    ''' </summary>
    Public ReadOnly Property ResolvedBy As String
        Get
            Dim modifiedByUser As AppUser = Nothing
            If (m_CustomerServiceIssueModel IsNot Nothing) Then
                modifiedByUser = Model.CustomerServiceIssue.GetPersonByID(m_CustomerServiceIssueModel.LastModifiedByAppUserID)
            End If

            If (modifiedByUser IsNot Nothing) AndAlso (modifiedByUser.Person IsNot Nothing) Then
                Return modifiedByUser.Person.FullName
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Formatted with the current culture's short date pattern; Nothing when the issue has no
    ''' resolution date.
    ''' </summary>
    Public ReadOnly Property ResolutionDate As String
        Get
            If (m_CustomerServiceIssueModel IsNot Nothing) AndAlso (m_CustomerServiceIssueModel.ResolutionDate.HasValue) Then
                Return m_CustomerServiceIssueModel.ResolutionDate.Value.ToShortDateString
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the model's last modification date, so the shown date is that of the most recent save.
    ''' </summary>
    Public ReadOnly Property IssueClosedInvalidDate As String
        Get
            If (m_CustomerServiceIssueModel IsNot Nothing) Then
                Return m_CustomerServiceIssueModel.LastModifiedDate.ToShortDateString
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The inverse of IsIssueUnResolved, exposed for the comment box's read-only binding.
    ''' </summary>
    Public ReadOnly Property IsReadOnlyComment As Boolean
        Get
            If Not m_IsIssueUnResolved Then
                Return True
            Else
                Return False


            End If
        End Get
    End Property

    ''' <summary>
    ''' Resolves a typed user name through AppUser.GetUserByUserName while the reporter kind is WIC
    ''' staff. A match replaces SelectedReportedByWICStaff and stores its ID for save.
    ''' </summary>
    Public Property SelectedReportedByWICStaffUserName As String
        Get
            Return m_SelectedReportedByWICStaffUserName
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedByWICStaffUserName")
            m_SelectedReportedByWICStaffUserName = value
            If m_IsReportedByWicStaff Then
                If Len(Trim(m_SelectedReportedByWICStaffUserName)) > 0 Then
                    Dim staffUser As AppUser = AppUser.GetUserByUserName(m_SelectedReportedByWICStaffUserName)

                    If staffUser IsNot Nothing Then
                        SelectedReportedByWICStaff = New AppUserVM(staffUser)
                    End If
                End If

                ' A failed lookup leaves an earlier selection in place. The message appears, and
                ' the text is cleared, only when no staff member is selected at all.
                If m_SelectedReportedByWICStaff IsNot Nothing Then
                    m_ReportedByID = m_SelectedReportedByWICStaff.ID
                Else
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidWICStaffUserID, SelectedReportedByWICID)
                    ShowMessageBox(msg, "Invalid WIC Staff User ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_SelectedReportedByWICStaffUserName = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedByWICStaffUserName")
        End Set
    End Property
    ''' <summary>
    ''' Assigning a family refreshes every derived display property in the same notification, so the
    ''' address, contact line and name visibility follow the selection.
    ''' </summary>
    Public Property SelectedReportedByFamily() As Model.Family
        Get
            Return m_SelectedReportedByFamily
        End Get
        Set(ByVal value As Model.Family)
            m_SelectedReportedByFamily = value
            RaisePropertyChanged("SelectedReportedByFamily", "ReportedByFamilyAddress", "ReportedByFamilyPreferredContactMethod", "IsReportedByFamilyNameVisible")
        End Set
    End Property

    ''' <summary>
    ''' The name shows only while Family is still the reporter kind, so switching kinds hides a
    ''' family chosen earlier without discarding it.
    ''' </summary>
    Public ReadOnly Property IsReportedByFamilyNameVisible() As Boolean
        Get
            If (m_SelectedReportedByFamily IsNot Nothing) AndAlso (IsReportedByFamily = True) Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The view model wraps an AppUser; both typed lookups and search results arrive here already
    ''' wrapped.
    ''' </summary>
    Public Property SelectedReportedByWICStaff() As AppUserVM
        Get
            Return m_SelectedReportedByWICStaff
        End Get
        Set(ByVal value As AppUserVM)
            m_SelectedReportedByWICStaff = value
            RaisePropertyChanged("SelectedReportedByWICStaff", "IsReportedByWICStaffNameVisisble")
        End Set
    End Property

    Public ReadOnly Property IsReportedByWICStaffNameVisisble As Boolean
        Get
            If (m_SelectedReportedByWICStaff IsNot Nothing) AndAlso (IsReportedByWicStaff = True) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Property SelectedReportedByVendor As Model.Vendor
        Get
            Return m_SelectedReportedByVendor
        End Get
        Set(value As Model.Vendor)
            m_SelectedReportedByVendor = value
            RaisePropertyChanged("SelectedReportedByVendor", "ReportedByVendorCurrentPhysicalAddress", "ReportedByVendorPrimaryContactMethod", "IsReportedByVendorNameVisible")
        End Set
    End Property

    ''' <summary>
    ''' The contact is the vendor contact person flagged IsPrimary. When there is none, it is the
    ''' first owner returned by GetVendorOwners after ordering by PercentOwned ascending.
    ''' </summary>
    Public ReadOnly Property ReportedByVendorPrimaryContactMethod As String
        Get
            If (m_SelectedReportedByVendor IsNot Nothing) Then
                Dim contactPerson As Model.Person = Nothing
                Dim contactPhone As Phone = Nothing
                Dim primaryContactPerson As Model.VendorContactPerson = (From _Item In m_SelectedReportedByVendor.VendorContactPersons Where _Item.IsPrimary = True).FirstOrDefault
                If (primaryContactPerson Is Nothing) Then
                    Dim vendorOwners As List(Of Model.VendorOwner) = Model.Vendor.GetVendorOwners(m_SelectedReportedByVendor.ID)
                    If (vendorOwners IsNot Nothing) Then
                        Dim primaryVendorOwner As Model.VendorOwner = vendorOwners.OrderBy(Function(_Item) _Item.PercentOwned).FirstOrDefault()
                        If (primaryVendorOwner IsNot Nothing) Then
                            contactPerson = primaryVendorOwner.Person
                            contactPhone = primaryVendorOwner.Phone
                        End If
                    End If
                Else
                    contactPerson = primaryContactPerson.Person
                    contactPhone = primaryContactPerson.Phone
                End If

                ' The text joins that person's email and formatted phone: both present give
                ' "email, phone", only one gives just that part, and neither gives an empty
                ' string, because VB & treats Nothing as empty.
                If (contactPerson IsNot Nothing) Then
                    Dim _returnPhone As String = Nothing
                    If (contactPhone IsNot Nothing) Then
                        If (String.IsNullOrEmpty(contactPerson.EmailAddress) = False) Then
                            _returnPhone = ", " & Formatting.US.FormatPhoneNumber(contactPhone.Number)
                        Else
                            _returnPhone = Formatting.US.FormatPhoneNumber(contactPhone.Number)
                        End If
                    End If
                    Return contactPerson.EmailAddress & _returnPhone
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Like the family version, the name stays hidden once the reporter kind is no longer Vendor.
    ''' </summary>
    Public ReadOnly Property IsReportedByVendorNameVisible() As Boolean
        Get
            If (m_SelectedReportedByVendor IsNot Nothing) AndAlso (IsReportedByVendor = True) Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Same resolution as SelectedReportedByWICID, but for the subject family: it requires the
    ''' Family subject kind, and the resolved ID goes to m_ReportedAboutID.
    ''' </summary>
    Public Property SelectedReportedAboutWICID As String
        Get
            Return m_SelectedReportedAboutWICID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedAboutWICID")
            m_SelectedReportedAboutWICID = value
            If m_IsReportedAboutFamily Then
                If Len(Trim(m_SelectedReportedAboutWICID)) > 0 Then
                    SelectedReportedAboutFamily = Model.Family.GetFamily(m_SelectedReportedAboutWICID)
                End If
                If IsNothing(m_SelectedReportedAboutFamily) = False Then
                    m_ReportedAboutID = m_SelectedReportedAboutFamily.ID
                Else
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidFamilyID, m_SelectedReportedAboutWICID)
                    ShowMessageBox(msg, "Invaild Family ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_SelectedReportedAboutWICID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedAboutWICID")
        End Set
    End Property


    ''' <summary>
    ''' Same resolution and WicId or ApplicationId rewrite as SelectedReportedByVendorID, for the
    ''' subject vendor. The vendor found here is also what the investigation checkbox and save's
    ''' investigation link use.
    ''' </summary>
    Public Property SelectedReportedAboutVendorID As String
        Get
            Return m_SelectedReportedAboutVendorID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedAboutVendorID")
            m_SelectedReportedAboutVendorID = value
            If m_IsReportedAboutVendor Then
                If Len(Trim(m_SelectedReportedAboutVendorID)) > 0 Then
                    SelectedReportedAboutVendor = Model.CustomerServiceIssue.GetVendorOnlyByWicID(m_SelectedReportedAboutVendorID)
                End If
                If IsNothing(m_SelectedReportedAboutVendor) = False Then
                    m_ReportedAboutID = m_SelectedReportedAboutVendor.ID
                    If (m_SelectedReportedAboutVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized) Then
                        m_SelectedReportedAboutVendorID = m_SelectedReportedAboutVendor.WicId
                    Else
                        m_SelectedReportedAboutVendorID = m_SelectedReportedAboutVendor.ApplicationId
                    End If
                Else
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidVendorID, m_SelectedReportedAboutVendorID)
                    ShowMessageBox(msg, "Invaild Vendor ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_SelectedReportedAboutVendorID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedAboutVendorID")
        End Set
    End Property

    ''' <summary>
    ''' Same address choice as ReportedByFamilyAddress: the mailing address only when Mail is
    ''' preferred and one exists, otherwise the physical address.
    ''' </summary>
    Public ReadOnly Property ReportedAboutFamilyAddress As Model.Address
        Get
            If (m_SelectedReportedAboutFamily IsNot Nothing) AndAlso (m_SelectedReportedAboutFamily.MailingAddress IsNot Nothing) AndAlso (m_SelectedReportedAboutFamily.PreferredMethodOfContactID = PreferredMethodOfContact.Mail) Then
                Return m_SelectedReportedAboutFamily.MailingAddress
            ElseIf (m_SelectedReportedAboutFamily IsNot Nothing) AndAlso (m_SelectedReportedAboutFamily.PhysicalAddress IsNot Nothing) Then
                Return m_SelectedReportedAboutFamily.PhysicalAddress
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ReportedAboutVendorCurrentPhysicalAddress As Model.Address
        Get
            If (m_SelectedReportedAboutVendor IsNot Nothing) Then
                Return m_SelectedReportedAboutVendor.CurrentPhysicalAddress
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same rules as ReportedByFamilyPreferredContactMethod, applied to the subject family.
    ''' </summary>
    Public ReadOnly Property ReportedAboutFamilyPreferredContactMethod As String
        Get
            If (m_SelectedReportedAboutFamily IsNot Nothing) AndAlso (m_SelectedReportedAboutFamily.PreferredMethodOfContactID.HasValue = True) Then
                If (m_SelectedReportedAboutFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.Phone) AndAlso (m_SelectedReportedAboutFamily.PrimaryTelephone IsNot Nothing) Then
                    Return String.Format("Preferred Contact Method: {0}", Formatting.US.FormatPhoneNumber(m_SelectedReportedAboutFamily.PrimaryTelephone.Number))
                ElseIf (m_SelectedReportedAboutFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.Email) AndAlso (m_SelectedReportedAboutFamily.EmailAddress IsNot Nothing) Then
                    Return String.Format("Preferred Contact Method: {0}", m_SelectedReportedAboutFamily.EmailAddress)
                ElseIf (m_SelectedReportedAboutFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.Mail) Then
                    Return StringTable.CustomerServiceIssue.InformationalMessages.PrimaryContact
                ElseIf (m_SelectedReportedAboutFamily.PreferredMethodOfContactID.Value = PreferredMethodOfContact.NoContact) Then
                    Return StringTable.CustomerServiceIssue.InformationalMessages.NoContact
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same resolution as SelectedReportedByWICStaffUserName, requiring the WIC staff subject kind
    ''' and storing the ID in m_ReportedAboutID.
    ''' </summary>
    Public Property SelectedReportedAboutWICStaffUserName As String
        Get
            Return m_SelectedReportedAboutWICStaffUserName
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedAboutWICStaffUserName")
            m_SelectedReportedAboutWICStaffUserName = value
            If m_IsReportedAboutWicStaff Then
                If Len(Trim(m_SelectedReportedAboutWICStaffUserName)) > 0 Then
                    Dim staffUser As AppUser = AppUser.GetUserByUserName(m_SelectedReportedAboutWICStaffUserName)

                    If staffUser IsNot Nothing Then
                        SelectedReportedAboutWICStaff = New AppUserVM(staffUser)
                    End If
                End If

                If m_SelectedReportedAboutWICStaff IsNot Nothing Then
                    m_ReportedAboutID = m_SelectedReportedAboutWICStaff.ID
                Else
                    Dim msg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidWICStaffUserID, SelectedReportedAboutWICID)
                    ShowMessageBox(msg, "Invaild WIC Staff User ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    m_SelectedReportedAboutWICStaffUserName = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedAboutWICStaffUserName")
        End Set
    End Property
    ''' <summary>
    ''' Raises the subject family's derived display properties together, as the reporter version
    ''' does.
    ''' </summary>
    Public Property SelectedReportedAboutFamily() As Model.Family
        Get
            Return m_SelectedReportedAboutFamily
        End Get
        Set(ByVal value As Model.Family)
            m_SelectedReportedAboutFamily = value
            RaisePropertyChanged("SelectedReportedAboutFamily", "ReportedAboutFamilyAddress", "ReportedAboutFamilyPreferredContactMethod", "IsReportedAboutFamilyNameVisible")
        End Set
    End Property

    Public ReadOnly Property IsReportedAboutFamilyNameVisible() As Boolean
        Get
            If (m_SelectedReportedAboutFamily IsNot Nothing) AndAlso (IsReportedAboutFamily = True) Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Holds the subject staff member chosen by typed user name, by search result, or when
    ''' InitializeTwo loads the stored party.
    ''' </summary>
    Public Property SelectedReportedAboutWICStaff() As AppUserVM
        Get
            Return m_SelectedReportedAboutWICStaff
        End Get
        Set(ByVal value As AppUserVM)
            m_SelectedReportedAboutWICStaff = value
            RaisePropertyChanged("SelectedReportedAboutWICStaff", "IsReportedAboutWICStaffNameVisible")
        End Set
    End Property

    Public ReadOnly Property IsReportedAboutWICStaffNameVisible As Boolean
        Get
            If (m_SelectedReportedAboutWICStaff IsNot Nothing) AndAlso (IsReportedAboutWicStaff = True) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Property SelectedReportedAboutVendor As Model.Vendor
        Get
            Return m_SelectedReportedAboutVendor
        End Get
        Set(value As Model.Vendor)
            m_SelectedReportedAboutVendor = value
            ' IsAssociateCheckBoxEnabled is raised as well, because the investigation checkbox is
            ' enabled only while a subject vendor is selected.
            RaisePropertyChanged("SelectedReportedAboutVendor", "ReportedAboutVendorCurrentPhysicalAddress", "ReportedAboutVendorPrimaryContactMethod", "IsReportedAboutVendorNameVisible", "IsAssociateCheckBoxEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Chooses the same contact person and builds the same email and phone text as
    ''' ReportedByVendorPrimaryContactMethod.
    ''' </summary>
    Public ReadOnly Property ReportedAboutVendorPrimaryContactMethod As String
        Get
            If (m_SelectedReportedAboutVendor IsNot Nothing) Then
                Dim contactPerson As Model.Person = Nothing
                Dim contactPhone As Phone = Nothing
                Dim primaryContactPerson As Model.VendorContactPerson = (From _Item In m_SelectedReportedAboutVendor.VendorContactPersons Where _Item.IsPrimary = True).FirstOrDefault
                If (primaryContactPerson Is Nothing) Then
                    Dim vendorOwners As List(Of Model.VendorOwner) = Model.Vendor.GetVendorOwners(m_SelectedReportedAboutVendor.ID)
                    If (vendorOwners IsNot Nothing) Then
                        Dim primaryVendorOwner As Model.VendorOwner = vendorOwners.OrderBy(Function(_Item) _Item.PercentOwned).FirstOrDefault()
                        If (primaryVendorOwner IsNot Nothing) Then
                            contactPerson = primaryVendorOwner.Person
                            contactPhone = primaryVendorOwner.Phone
                        End If
                    End If
                Else
                    contactPerson = primaryContactPerson.Person
                    contactPhone = primaryContactPerson.Phone
                End If

                If (contactPerson IsNot Nothing) Then
                    Dim _returnPhone As String = Nothing
                    If (contactPhone IsNot Nothing) Then
                        If (String.IsNullOrEmpty(contactPerson.EmailAddress) = False) Then
                            _returnPhone = ", " & Formatting.US.FormatPhoneNumber(contactPhone.Number)
                        Else
                            _returnPhone = Formatting.US.FormatPhoneNumber(contactPhone.Number)
                        End If
                    End If
                    Return contactPerson.EmailAddress & _returnPhone
                Else
                    ' Here a missing vendor or contact person gives Nothing rather than
                    ' String.Empty.
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also feeds IsAssociateCheckBoxEnabled, so the checkbox follows this value.
    ''' </summary>
    Public ReadOnly Property IsReportedAboutVendorNameVisible() As Boolean
        Get
            If (m_SelectedReportedAboutVendor IsNot Nothing) AndAlso (IsReportedAboutVendor = True) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return m_IsVisisble
        End Get
        Set(ByVal value As Boolean)
            m_IsVisisble = value
        End Set
    End Property

    ''' <summary>
    ''' Raises its own change so a bound button can appear or disappear after the value is set.
    ''' </summary>
    Public Property IsAssignIssueButtonVisisble() As Boolean
        Get
            Return m_IsAssignIssueButtonVisisble
        End Get
        Set(ByVal value As Boolean)
            m_IsAssignIssueButtonVisisble = value
            RaisePropertyChanged("IsAssignIssueButtonVisisble")
        End Set
    End Property

    ''' <summary>
    ''' Works as one button of a radio group: only a True value on a new issue does anything,
    ''' selecting Family and clearing the other four reporter kinds through their fields. False is
    ''' ignored, so an existing issue cannot change its reporter.
    ''' </summary>
    Public Property IsReportedByFamily() As Boolean
        Get
            Return m_IsReportedByFamily
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                ' Going through the IsReportedBy and IsReportedAbout setters clears the "choose a
                ' reporter" error and marks the page dirty; each reporter-kind setter does the
                ' same.
                IsReportedBy = True
                IsReportedAbout = False
                ' Written to the field, so the notification raised at the end of the setter is
                ' what refreshes the caption.
                m_ReportedBySearchName = "Search Family"
                m_IsReportedByFamily = True
                m_IsReportedByVendor = False
                m_IsReportedByWicStaff = False
                m_IsReportedByOther = False
                m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects Vendor as the only reporter kind; the same new-issue and True-only rules as
    ''' IsReportedByFamily apply.
    ''' </summary>
    Public Property IsReportedByVendor() As Boolean
        Get
            Return m_IsReportedByVendor
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = True
                IsReportedAbout = False
                m_ReportedBySearchName = "Search Vendor"
                m_IsReportedByFamily = False
                m_IsReportedByVendor = True
                m_IsReportedByWicStaff = False
                m_IsReportedByOther = False
                m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects WIC staff as the only reporter kind, under the same rules.
    ''' </summary>
    Public Property IsReportedByWicStaff() As Boolean
        Get
            Return m_IsReportedByWicStaff
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = True
                IsReportedAbout = False
                m_ReportedBySearchName = "Search WIC Staff"
                m_IsReportedByFamily = False
                m_IsReportedByVendor = False
                m_IsReportedByWicStaff = True
                m_IsReportedByOther = False
                m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedByAnonymous() As Boolean
        Get
            Return m_IsReportedByAnonymous
        End Get
        Set(ByVal value As Boolean)
            ' Anonymous has no search box, so the search caption is left as it was. Save writes no
            ' complainer row for this kind.
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = True
                IsReportedAbout = False
                m_IsReportedByFamily = False
                m_IsReportedByVendor = False
                m_IsReportedByWicStaff = False
                m_IsReportedByOther = False
                m_IsReportedByAnonymous = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Other is saved as free text from ReportedByOther, so no search caption is set.
    ''' </summary>
    Public Property IsReportedByOther() As Boolean
        Get
            Return m_IsReportedByOther
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = True
                IsReportedAbout = False
                m_IsReportedByFamily = False
                m_IsReportedByVendor = False
                m_IsReportedByWicStaff = False
                m_IsReportedByOther = True
                m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedAboutFamily() As Boolean
        Get
            Return m_IsReportedAboutFamily
        End Get
        Set(ByVal value As Boolean)
            ' Like the reporter setters, this responds only to True on a new issue and keeps the
            ' subject kinds mutually exclusive.
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = False
                IsReportedAbout = True
                m_ReportedAboutSearchName = "Search Family"
                m_IsReportedAboutFamily = True
                m_IsReportedAboutVendor = False
                m_IsReportedAboutWicStaff = False
                m_IsReportedAboutOther = False
                m_IsReportedAboutLocation = False
                m_IsReportedAboutPolicyAndProcedure = False
                ' The type list is rebuilt from configuration as the Family types plus the
                ' civil-rights types, and the type selector is enabled. The choices therefore
                ' follow the last subject kind picked.
                m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) (_IssueType.IssueTypeCategory = IssueTypeCategory.Family OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight)).ToList
                m_IsIssueTypeEnabled = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects Vendor as the subject and narrows the types to the Vendor and CivilRight categories;
    ''' the investigation checkbox becomes available once a vendor is selected.
    ''' </summary>
    Public Property IsReportedAboutVendor() As Boolean
        Get
            Return m_IsReportedAboutVendor
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = False
                IsReportedAbout = True
                m_ReportedAboutSearchName = "Search Vendor"
                m_IsReportedAboutFamily = False
                m_IsReportedAboutVendor = True
                m_IsReportedAboutWicStaff = False
                m_IsReportedAboutOther = False
                m_IsReportedAboutLocation = False
                m_IsReportedAboutPolicyAndProcedure = False
                m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) (_IssueType.IssueTypeCategory = IssueTypeCategory.Vendor OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight)).ToList
                m_IsIssueTypeEnabled = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects WIC staff as the subject, with the WICStaff and CivilRight types.
    ''' </summary>
    Public Property IsReportedAboutWicStaff() As Boolean
        Get
            Return m_IsReportedAboutWicStaff
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = False
                IsReportedAbout = True
                m_ReportedAboutSearchName = "Search WIC Staff"
                m_IsReportedAboutFamily = False
                m_IsReportedAboutVendor = False
                m_IsReportedAboutWicStaff = True
                m_IsReportedAboutOther = False
                m_IsReportedAboutLocation = False
                m_IsReportedAboutPolicyAndProcedure = False
                m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) (_IssueType.IssueTypeCategory = IssueTypeCategory.WICStaff OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight)).ToList
                m_IsIssueTypeEnabled = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects Other as the subject, with the Other and CivilRight types; the text goes to
    ''' ReportedAboutOther.
    ''' </summary>
    Public Property IsReportedAboutOther() As Boolean
        Get
            Return m_IsReportedAboutOther
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = False
                IsReportedAbout = True
                m_IsReportedAboutFamily = False
                m_IsReportedAboutVendor = False
                m_IsReportedAboutWicStaff = False
                m_IsReportedAboutOther = True
                m_IsReportedAboutLocation = False
                m_IsReportedAboutPolicyAndProcedure = False
                m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) (_IssueType.IssueTypeCategory = IssueTypeCategory.Other OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight)).ToList
                m_IsIssueTypeEnabled = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Choosing Location does not pick a scope. Validate then requires one of the IsLocation* flags
    ''' and a selected entry for it.
    ''' </summary>
    Public Property IsReportedAboutLocation() As Boolean
        Get
            Return m_IsReportedAboutLocation
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = False
                IsReportedAbout = True
                m_IsReportedAboutFamily = False
                m_IsReportedAboutVendor = False
                m_IsReportedAboutWicStaff = False
                m_IsReportedAboutOther = False
                m_IsReportedAboutLocation = True
                m_IsReportedAboutPolicyAndProcedure = False
                m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) (_IssueType.IssueTypeCategory = IssueTypeCategory.Location OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight)).ToList
                m_IsIssueTypeEnabled = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selects Policy and Procedure as the subject, with the PolicyAndProcedure and CivilRight
    ''' types; the text goes to ReportedAboutPolicyAndProcedure.
    ''' </summary>
    Public Property IsReportedAboutPolicyAndProcedure() As Boolean
        Get
            Return m_IsReportedAboutPolicyAndProcedure
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso IsNewCustomerServiceIssue Then
                IsReportedBy = False
                IsReportedAbout = True
                m_IsReportedAboutFamily = False
                m_IsReportedAboutVendor = False
                m_IsReportedAboutWicStaff = False
                m_IsReportedAboutOther = False
                m_IsReportedAboutLocation = False
                m_IsReportedAboutPolicyAndProcedure = True
                m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) (_IssueType.IssueTypeCategory = IssueTypeCategory.PolicyAndProcedure OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight)).ToList
                m_IsIssueTypeEnabled = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replaced by OnAssignIssue and OnMessageBoxOkcancel; the view binds to the instance this
    ''' raises.
    ''' </summary>
    Public Property CustomerServiceIssueAssignmentPopup() As CustomerServiceIssueAssignmentPopup
        Get
            Return m_CustomerServiceIssueAssignmentPopup
        End Get
        Set(ByVal value As CustomerServiceIssueAssignmentPopup)
            m_CustomerServiceIssueAssignmentPopup = value
            RaisePropertyChanged("CustomerServiceIssueAssignmentPopup")
        End Set
    End Property

    ''' <summary>
    ''' Created by OnSave when the chosen status is Resolved.
    ''' </summary>
    Public Property ResolutionReasonPopup() As ResolutionReasonPopup
        Get
            Return m_ResolutionReasonPopup
        End Get
        Set(ByVal value As ResolutionReasonPopup)
            m_ResolutionReasonPopup = value
            RaisePropertyChanged("ResolutionReasonPopup")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change; OnAssociateIssue writes the field and raises the name itself.
    ''' </summary>
    Public Property AssociateCustomerServiceIssuePopup() As AssociateCustomerServiceIssuePopup
        Get
            Return m_AssociateCustomerServiceIssuePopup
        End Get
        Set(ByVal value As AssociateCustomerServiceIssuePopup)
            m_AssociateCustomerServiceIssuePopup = value
        End Set
    End Property

    ''' <summary>
    ''' Choosing the clinic scope reloads the user's clinics and preselects the first (Nothing when
    ''' the user has none). It drops the agency selections together with their validation errors.
    ''' Setting False only stores the flag.
    ''' </summary>
    Public Property IsLocationClinic() As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(ByVal value As Boolean)
            m_IsLocationClinic = value
            If m_IsLocationClinic Then
                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False
                ' The list is rebuilt on each selection, so it reflects the signed-in user's
                ' clinics at that moment.
                m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
                SelectedClinic = (From ClinicVM In m_AllClinicsForUser).FirstOrDefault()
                m_SelectedStateAgency = Nothing
                m_SelectedLocalAgency = Nothing

                ' The selection was just replaced, so any error left on a location field no longer
                ' applies.
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")
            End If

            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth")
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for local agencies. The list loaded here is also what the non-loading
    ''' LocalAgencies property returns afterwards.
    ''' </summary>
    Public Property IsLocationLocalAgency() As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(ByVal value As Boolean)
            m_IsLocationLocalAgency = value
            If m_IsLocationLocalAgency Then
                m_IsLocationClinic = False
                m_IsLocationStateWide = False
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
                SelectedLocalAgency = (From LocalAgencyVM In m_AllLocalAgenciesForUser).FirstOrDefault()
                m_SelectedStateAgency = Nothing
                m_SelectedClinic = Nothing

                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedStateAgency")
            End If

            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth")
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for state agencies; the first state agency the user has is preselected.
    ''' </summary>
    Public Property IsLocationStateWide() As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(ByVal value As Boolean)
            m_IsLocationStateWide = value
            If m_IsLocationStateWide Then
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedStateAgency = (From StateAgencyVM In m_AllStateAgenciesForUser).FirstOrDefault()
                m_SelectedLocalAgency = Nothing
                m_SelectedClinic = Nothing

                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
            End If

            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth")
        End Set
    End Property

    Public ReadOnly Property StateAgencies() As List(Of StateAgencyVM)
        Get
            ' The only list property that loads on demand; reading it fills all three lists when
            ' the state list is missing.
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllClinicWorkLocationForUser()
            End If
            Return m_AllStateAgenciesForUser
        End Get
    End Property

    ''' <summary>
    ''' Does not load on demand and stays Nothing until GetAllClinicWorkLocationForUser or
    ''' IsLocationLocalAgency fills it. InitializeTwo relies on this by setting
    ''' IsLocationLocalAgency before querying the list.
    ''' </summary>
    Public ReadOnly Property LocalAgencies() As List(Of LocalAgencyVM)
        Get
            Return m_AllLocalAgenciesForUser
        End Get
    End Property

    ''' <summary>
    ''' Also does not load on demand; IsLocationClinic or GetAllClinicWorkLocationForUser fills it.
    ''' </summary>
    Public ReadOnly Property Clinics() As List(Of ClinicVM)
        Get
            Return m_AllClinicsForUser
        End Get
    End Property

    ''' <summary>
    ''' Read on save only while the state-wide scope is chosen.
    ''' </summary>
    Public Property SelectedStateAgency() As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)
            m_SelectedStateAgency = value
            RaisePropertyChanged("SelectedStateAgency")
        End Set
    End Property

    Public Property SelectedLocalAgency() As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgencyVM)
            m_SelectedLocalAgency = value
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property

    Public Property SelectedClinic() As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal value As ClinicVM)
            m_SelectedClinic = value
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property
#End Region
#End Region

#Region "Methods"
    ''' <summary>
    ''' Replaces all three lists with the signed-in user's current assignments.
    ''' </summary>
    Private Sub GetAllClinicWorkLocationForUser()
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
        m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
    End Sub

    ''' <summary>
    ''' Prefers the current clinic, wrapped in a new ClinicVM, over the first of the user's clinics.
    ''' The fallback reads m_AllClinicsForUser.Count, so the lists must already be loaded. Only the
    ''' field is set, so no change is raised.
    ''' </summary>
    Public Sub SelectDefaultChoices()
        ' If user is assigned to current clinic then select current clinic
        Dim currentClinic As Model.Clinic = Model.Clinic.Current
        If currentClinic IsNot Nothing Then
            m_SelectedClinic = New ClinicVM(currentClinic)
        Else
            m_SelectedClinic = If(m_AllClinicsForUser.Count > 0, (From ClinicVM In m_AllClinicsForUser).FirstOrDefault(), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Wraps each entity in order. An empty list gives an empty result; a Nothing list makes For
    ''' Each throw.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim _list As List(Of StateAgencyVM) = New List(Of StateAgencyVM)()
        For Each StateAgency As StateAgency In StateAgencies
            Dim StateAgencyVM As StateAgencyVM = New StateAgencyVM With {.StateAgency = StateAgency}
            _list.Add(StateAgencyVM)
        Next
        Return _list
    End Function

    ''' <summary>
    ''' Same wrapping for local agencies, keeping their order.
    ''' </summary>
    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim _list As List(Of LocalAgencyVM) = New List(Of LocalAgencyVM)()
        For Each LocalAgency As LocalAgency In LocalAgencies
            Dim LocalAgencyVM As LocalAgencyVM = New LocalAgencyVM()
            LocalAgencyVM.LocalAgency = LocalAgency
            _list.Add(LocalAgencyVM)
        Next
        Return _list
    End Function

    ''' <summary>
    ''' Same wrapping for clinics, keeping their order.
    ''' </summary>
    Private Function ConvertToClinicVM(ByVal Clinics As IList(Of Model.Clinic)) As List(Of ClinicVM)
        Dim _list As List(Of ClinicVM) = New List(Of ClinicVM)()
        For Each Clinic As Model.Clinic In Clinics
            Dim ClinicVM As ClinicVM = New ClinicVM()
            ClinicVM.Clinic = Clinic
            _list.Add(ClinicVM)
        Next
        Return _list
    End Function

    ''' <summary>
    ''' Handler for the assignment popup's SaveButtonClicked; it receives the new assignee text.
    ''' Storing it and switching the caption to "Reassign Issue" lets the page show the assignment
    ''' without reloading the issue.
    ''' </summary>
    Public Sub RefreshAssignButtonContent(_CurrentlyAssignedTo As String)
        m_CurrentlyIssueAssignedTo = _CurrentlyAssignedTo
        AssignButtonContent = "Reassign Issue"
        RaisePropertyChanged("AssignButtonContent", "CurrentlyIssueAssignedTo", "IsIssueCurrentlyAssigned")

    End Sub

    ''' <summary>
    ''' Switches the associate caption once an association exists.
    ''' </summary>
    Public Sub RefreshAssociateButtonContent()
        AssociateButtonContent = "Reassociate Issue"
        RaisePropertyChanged("AssociateButtonContent")
    End Sub

#Region "Button Event Handlers"
    ''' <summary>
    ''' A new RelayCommand is built on each read. Its can-execute asks SecurityManager for
    ''' assignment update access and passes Not PageIsReadOnly as the second argument, so the
    ''' read-only state is part of the check.
    ''' </summary>
    Public ReadOnly Property AssignIssueCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAssignIssue, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue_Assignment, Not PageIsReadOnly))
        End Get
    End Property

    ''' <summary>
    ''' Same construction for association, checked against the association secure area.
    ''' </summary>
    Public ReadOnly Property AssociateCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAssociateIssue, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue_Association, Not PageIsReadOnly))
        End Get
    End Property

    ''' <summary>
    ''' Save is gated on general issue update access with True as the second argument, so the page's
    ''' read-only state does not enter this check.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property

    ''' <summary>
    ''' Cancel has no can-execute, so leaving the page is available to every user.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' The six search commands share the same general update-access check as save.
    ''' </summary>
    Public ReadOnly Property ReportedByFamilySearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedByFamilySearch, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property
    Public ReadOnly Property ReportedByVendorSearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedByVendorSearch, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property
    Public ReadOnly Property ReportedByWICStaffSearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedByWICStaffSearch, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property
    Public ReadOnly Property ReportedAboutFamilySearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedAboutFamilySearch, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property
    Public ReadOnly Property ReportedAboutVendorSearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedAboutVendorSearch, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property
    Public ReadOnly Property ReportedAboutWICStaffSearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedAboutWICStaffSearch, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True))
        End Get
    End Property
    ''' <summary>
    ''' Enablement comes from CanCreateCaseFileCommand, which depends on the chosen party kinds.
    ''' </summary>
    Public ReadOnly Property CreateCaseFileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCreateCaseFile, AddressOf CanCreateCaseFileCommand)
        End Get
    End Property

    ''' <summary>
    ''' Allowed with update access when the issue is about a family, or when a family reports about
    ''' WIC staff or a vendor. Other combinations, such as a vendor reporting about a vendor, return
    ''' False.
    ''' </summary>
    Private Function CanCreateCaseFileCommand(param As Object) As Boolean
        If SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True) Then
            Return (IsReportedAboutFamily OrElse (IsReportedByFamily AndAlso IsReportedAboutWicStaff) OrElse (IsReportedByFamily AndAlso IsReportedAboutVendor))
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies creation and last-modification details from a stored model. It assigns the property,
    ''' so the view is told about the new audit object.
    ''' </summary>
    Private Sub InitializeAuditDetails(ByVal CustomerServiceIssue As Model.CustomerServiceIssue)
        ' Add AuditDetails control
        AuditDetailsVM = New AuditDetails
        ' Created By
        AuditDetailsVM.CreatedDate = CustomerServiceIssue.CreatedDate
        AuditDetailsVM.CreatedByUser = CustomerServiceIssue.CreatedBy
        ' Last Modified By
        AuditDetailsVM.LastModifiedDate = CustomerServiceIssue.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = CustomerServiceIssue.LastModifiedBy
    End Sub

    ''' <summary>
    ''' Each click builds a new assignment popup for the current model, passing False as the third
    ''' argument where OnMessageBoxOkcancel passes True. The popup's save comes back through
    ''' RefreshAssignButtonContent.
    ''' </summary>
    Private Sub OnAssignIssue(ByVal Navigate As Object)
        ' Hook up popup
        Me.CustomerServiceIssueAssignmentPopup = New CustomerServiceIssueAssignmentPopup(m_CustomerServiceIssueModel, IsNewCustomerServiceIssue, False)

        ' Pass messagebox vm to popup assignment control so that it could bind to it
        Me.MessageBoxVM = m_MessageboxVM
        ' Set on the popup before it is shown, so its first message already uses the shared box.
        Me.CustomerServiceIssueAssignmentPopup.MessageBoxVM = Me.MessageBoxVM
        ' Add event handlers:
        'Subscribes to CustomerServiceAssignmentpopup Save button event
        AddHandler m_CustomerServiceIssueAssignmentPopup.SaveButtonClicked, AddressOf RefreshAssignButtonContent
        ' The popup is shown last, after its handler and message box are in place.
        m_CustomerServiceIssueAssignmentPopup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' The popup is given this page object; the field is written directly, so the property name is
    ''' raised by hand afterwards.
    ''' </summary>
    Private Sub OnAssociateIssue(ByVal Navigate As Object)
        'Instantiates popup class
        m_AssociateCustomerServiceIssuePopup = New AssociateCustomerServiceIssuePopup(Me)

        'Shows customer service issue popup
        m_AssociateCustomerServiceIssuePopup.ShowPopup = True

        ' Sets the property AssociateCustomerServiceIssuePopup to true
        RaisePropertyChanged("AssociateCustomerServiceIssuePopup")
    End Sub

    ''' <summary>
    ''' Leaves the page by publishing events. With an investigation to return to, a
    ''' VendorInvestigation view model is built from a fresh load and navigated to; otherwise a
    ''' back-navigation event is published.
    ''' </summary>
    Public Sub OnCancel(ByVal Navigate As Object)
        ' Copies the scanning dialog's dirty state first, so unsaved scanned documents count
        ' toward PageIsDirty before navigation is published.
        If Me.m_ScanningDialogsVM.PageIsDirty Then
            Me.PageIsDirty = True
        End If
        ' Check whether this button comes from Investigation main page
        If m_InvestigationID.HasValue Then
            Dim objInvestigation As Model.Investigation = Model.Investigation.GetInvestigation(m_InvestigationID.Value)
            Dim VendorInvestigation As VendorInvestigation = New VendorInvestigation(objInvestigation)

            'Sends it to the eventaggregator.
            Dim Payload As Events.NavMgrNavigationPayload = New Events.NavMgrNavigationPayload() With {.View = "VendorInvestigation", .ViewModel = VendorInvestigation}
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(Payload)
        Else
            ' Send back navigate event
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen reason's ID on the model and then runs save. With no reason chosen, save
    ''' still runs and the model keeps whatever resolution type it had.
    ''' </summary>
    Private Sub OnResolutionReasonPopupSaveButtonClicked()
        If (m_ResolutionReasonPopup IsNot Nothing) Then
            If (m_ResolutionReasonPopup.SelectedResolutionReason IsNot Nothing) Then
                m_CustomerServiceIssueModel.lkCustomerServiceIssueResolutionTypeID = m_ResolutionReasonPopup.SelectedResolutionReason.ID
            End If
        End If
        save()
    End Sub

    ''' <summary>
    ''' Cancelling the reason popup skips save, so a Resolved selection stays unsaved on screen.
    ''' </summary>
    Private Sub OnResolutionReasonPopupCancelButtonClicked()
        'We really dont need to do anything here.
    End Sub

    ''' <summary>
    ''' Validation starts clean: all errors are cleared, Validate adds one per broken rule, and
    ''' IsValid decides whether to continue.
    ''' </summary>
    Private Sub OnSave(ByVal Navigate As Object)
        ' Reset error summary & errors               
        ClearAllValidationErrors()

        ' Validate the form
        Validate()

        If IsValid Then
            ' Validate adds an error when no status is selected, so this read of
            ' m_SelectedIssueStatus relies on IsValid reflecting that error.
            If (m_SelectedIssueStatus.ID = IssueStatus.Resolved) Then
                'Create popup and force user to select a reason for why the issue is being resolved.
                m_ResolutionReasonPopup = New ResolutionReasonPopup(Me)
                AddHandler m_ResolutionReasonPopup.SaveButtonClicked, AddressOf OnResolutionReasonPopupSaveButtonClicked
                AddHandler m_ResolutionReasonPopup.CancelButtonClicked, AddressOf OnResolutionReasonPopupCancelButtonClicked
                m_ResolutionReasonPopup.ShowPopup = True
                RaisePropertyChanged("ResolutionReasonPopup")
            Else
                save()
            End If
        Else
            ' Show error summary & make the page dirty
            IsValidationErrorSummaryVisible = True
            ' A failed save leaves the page dirty, so unsaved-change handling still applies.
            PageIsDirty = True

            ' Raise property changed
            RaisePropertyChanged()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs inside one TransactionScope, so party rows, a new investigation and the issue commit
    ''' together at scope.Complete. The insert path calls InsertOrUpdateCustomerServiceIssue twice:
    ''' first for the issue fields, then for the party and investigation links set on the returned
    ''' model. Exceptions are rethrown to the caller.
    ''' </summary>
    Public Sub save()

        ' Wrap everything in a transaction
        Try
            Using scope As New Transactions.TransactionScope

                ' Chosen from the model's ID, so once a first save has returned an ID, later saves
                ' on this page take the update path.
                If IsNewCustomerServiceIssue Then

#Region "Insert New Customer Service Issue"
                    Dim complainer As CustomerServiceIssueParty
                    Dim complainee As CustomerServiceIssueParty
                    Dim cstmrSrvIssue As Model.CustomerServiceIssue

                    ' Insert CustomerSrvIssue
                    cstmrSrvIssue = m_CustomerServiceIssueModel
                    ' cstmrSrvIssue refers to the same object as m_CustomerServiceIssueModel, so
                    ' these assignments fill the model saved below. Setting the alias to Nothing
                    ' afterwards leaves the model untouched.
                    If m_IssueCreationDate.HasValue Then cstmrSrvIssue.IssueCreatedDate = m_IssueCreationDate.Value
                    If m_IncidentDate.HasValue Then cstmrSrvIssue.IncidentDate = m_IncidentDate.Value
                    If m_TargetResolutionDate.HasValue Then cstmrSrvIssue.TargetResolutionDate = New Nullable(Of Date)(m_TargetResolutionDate.Value)
                    cstmrSrvIssue.ctCustomerServiceIssueStatusID = m_SelectedIssueStatus.ID
                    ' The resolution date is stamped with today when the issue is created already
                    ' resolved.
                    If (m_SelectedIssueStatus.ID = CreateCustomerServiceIssue.IssueStatus.Resolved) Then
                        'We need to set the resolution date if the issue is resolved.  In an ideal world, this could be done in the back-end on the update/insert method, but that is more work than it is worth.
                        cstmrSrvIssue.ResolutionDate = New Nullable(Of Date)(TormevoDate.Today)
                    End If
                    cstmrSrvIssue.lkCustomerServiceIssueTypeID = m_SelectedIssueType.ID
                    ' Case-insensitive substring test on the type name: a type named "Civil Rights
                    ' Complaint" matches because "civil right" is contained in "civil rights". The
                    ' same test sets both IsCivilRightsIssue and CreateCaseFile.
                    If m_SelectedIssueType.Name.ToLower.Contains("civil right") Then
                        cstmrSrvIssue.IsCivilRightsIssue = True
                        cstmrSrvIssue.CreateCaseFile = True
                    Else
                        cstmrSrvIssue.IsCivilRightsIssue = False
                        cstmrSrvIssue.CreateCaseFile = False
                    End If
                    cstmrSrvIssue.IsConfidential = m_IsConfidential
                    cstmrSrvIssue.ReportedByAnonymous = m_IsReportedByAnonymous
                    cstmrSrvIssue.Description = m_IssueDescription
                    ' The party references are emptied here; the parties are saved separately
                    ' below and linked through the ID properties instead.
                    cstmrSrvIssue.CustomerServiceIssueComplainer = Nothing
                    cstmrSrvIssue.CustomerServiceIssueComplainee = Nothing
                    ' When SaveCommentThread returns True, the thread's ID is copied onto the
                    ' model.
                    Dim blnVal As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
                    If (blnVal = True) Then
                        cstmrSrvIssue.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    End If
                    cstmrSrvIssue = Nothing

                    'Save scanned docs
                    Services.FileService.Current.SaveFiles(m_CustomerServiceIssueModel.ScannedDocuments)
                    ' The model is replaced with the returned one, so the party IDs and the
                    ' investigation link set below land on the stored instance.
                    m_CustomerServiceIssueModel = Model.CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)

                    ' Unless it is anonymous, insert the Complainer Information in CustomerSrvIssueParty 
                    If Not m_IsReportedByAnonymous Then
                        ' IsComplaintee False marks the reporting side. The branch follows the
                        ' reporter flag, so m_ReportedByID goes only to the column that matches
                        ' the chosen kind.
                        complainer = New CustomerServiceIssueParty
                        complainer.IsComplaintee = False
                        If (m_IsReportedByFamily = True) Then
                            complainer.FamilyID = m_ReportedByID
                        ElseIf (m_IsReportedByVendor = True) Then
                            complainer.VendorID = m_ReportedByID
                        ElseIf (m_IsReportedByWicStaff = True) Then
                            complainer.AppUserID = m_ReportedByID
                        ElseIf (Me.IsReportedByOther = True) Then
                            complainer.Other = m_ReportedByOther
                        End If
                        complainer = complainer.Save
                        m_CustomerServiceIssueModel.CustomerServiceIssuePartyComplainerID = complainer.ID
                    End If

                    'Insert complainant information in CustomerSrvIssueParty
                    complainee = New CustomerServiceIssueParty
                    ' IsComplaintee True marks the subject row; exactly one of the branches below
                    ' fills it, following the subject flag.
                    complainee.IsComplaintee = True
                    If (m_IsReportedAboutVendor = True) Then
                        ' AssociateReportedAboutVendorWithInvestigation sets InvestigationID on
                        ' the model, and the second InsertOrUpdate call stores it.
                        complainee.VendorID = m_ReportedAboutID
                        'We need to associate a vendor with an investigation.
                        AssociateReportedAboutVendorWithInvestigation(m_ReportedAboutID)
                    ElseIf (m_IsReportedAboutFamily = True) Then
                        complainee.FamilyID = m_ReportedAboutID
                    ElseIf (m_IsReportedAboutWicStaff = True) Then
                        complainee.AppUserID = m_ReportedAboutID
                    ElseIf (m_IsReportedAboutPolicyAndProcedure = True) Then
                        complainee.PolicyAndProcedure = m_ReportedAboutPolicyAndProcedure
                    ElseIf (m_IsReportedAboutOther = True) Then
                        complainee.Other = m_ReportedAboutOther
                    ElseIf (m_IsReportedAboutLocation = True) Then
                        ' A location is saved in the order state-wide, local agency, clinic.
                        ' Validate makes sure the chosen scope has a selected entry.
                        If (m_IsLocationStateWide = True) Then
                            complainee.StateID = m_SelectedStateAgency.ID
                        ElseIf (m_IsLocationLocalAgency = True) Then
                            complainee.LocalAgemcyID = m_SelectedLocalAgency.ID
                        ElseIf m_IsLocationClinic = True Then
                            complainee.ClinicID = m_SelectedClinic.ID
                        End If
                    End If
                    complainee = complainee.Save
                    m_CustomerServiceIssueModel.CustomerServiceIssuePartyComplainteeID = complainee.ID

                    'Save scanned docs
                    Services.FileService.Current.SaveFiles(m_CustomerServiceIssueModel.ScannedDocuments)
                    ' This second call stores the complainer and complainee IDs, plus any
                    ' investigation link, on the issue created above.
                    m_CustomerServiceIssueModel = Model.CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)

                    ' Closed statuses post their message and navigate back at once. An open issue
                    ' offers immediate assignment when the user may assign, and otherwise posts
                    ' the created message with the new ID and goes back.
                    If (m_SelectedIssueStatus.ID = IssueStatus.Resolved) Then
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreatedAndResolved & CStr(m_CustomerServiceIssueModel.ID))
                        ' Send back navigate event
                        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
                    ElseIf (m_SelectedIssueStatus.ID = IssueStatus.ClosedInvalid) Then
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreatedAndClosedInvalid & CStr(m_CustomerServiceIssueModel.ID))
                        'Send back navigate event 
                        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
                    Else
                        ' Update popup
                        If SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue_Assignment, True) Then
                            ' The Yes/No answer goes to OnMessageBoxOkcancel, which either opens
                            ' the assignment popup or posts the created message and navigates
                            ' back.
                            ShowMessageBox(StringTable.CustomerServiceIssue.WarningMessages.AssignIssue, "Customer Service Issue Save Success", MessageBoxButton.YesNo, MessageBoxImage.Question, Nothing, AddressOf OnMessageBoxOkcancel, False, False)
                        Else
                            PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreated & CStr(m_CustomerServiceIssueModel.ID))
                            ' Send back navigate event
                            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
                        End If
                    End If
                    'Set the IssueIdentifier so that we can make the assignment later.
                    IssueIdentifier = m_CustomerServiceIssueModel.ID

#End Region

                Else
#Region "Update Existing Customer Service Issue"

                    ' Other update service issue fields
                    m_CustomerServiceIssueModel.lkCustomerServiceIssueTypeID = m_SelectedIssueType.ID
                    ' Only the fields assigned below are copied from the form onto the loaded
                    ' model before the update call.
                    m_CustomerServiceIssueModel.ctCustomerServiceIssueStatusID = m_SelectedIssueStatus.ID
                    ' The resolution date is set to today on each save made while the status is
                    ' Resolved.
                    If (m_SelectedIssueStatus.ID = IssueStatus.Resolved) Then
                        'We need to set the resolution date if the issue is resolved.  In an ideal world, this could be done in the back-end on the update/insert method, but that is more work than it is worth.
                        m_CustomerServiceIssueModel.ResolutionDate = New Nullable(Of Date)(TormevoDate.Today)
                    End If
                    If m_SelectedIssueType.Name.ToLower.Contains("civil right") Then
                        m_CustomerServiceIssueModel.IsCivilRightsIssue = True
                        m_CustomerServiceIssueModel.CreateCaseFile = True
                    Else
                        m_CustomerServiceIssueModel.IsCivilRightsIssue = False
                        m_CustomerServiceIssueModel.CreateCaseFile = False
                    End If

                    ' Update reported about vendor
                    If (m_SelectedReportedAboutVendor IsNot Nothing) Then
                        ' Runs only when a subject vendor is loaded, so for other subjects the
                        ' stored InvestigationID is left alone; for a vendor, an unchecked box
                        ' clears it.
                        AssociateReportedAboutVendorWithInvestigation(m_SelectedReportedAboutVendor.ID)
                    End If

                    'This will save the comment thread and get an IDD if needed.
                    Dim blnVal As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
                    If (blnVal = True) Then
                        m_CustomerServiceIssueModel.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    End If

                    'Save scanned docs
                    Services.FileService.Current.SaveFiles(m_CustomerServiceIssueModel.ScannedDocuments)
                    m_CustomerServiceIssueModel = Model.CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)

                    ' Tested on the model returned by the update, so the status that was stored
                    ' drives the WIC task and the message.
                    If (m_CustomerServiceIssueModel.ctCustomerServiceIssueStatusID = IssueStatus.Resolved) Then
                        'Close the Customer Service Issue if the issue status is of type resolved.
                        WICTask.CloseCustomerServiceIssueWICTask(m_CustomerServiceIssueModel.ID)
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueResolved)
                    ElseIf (m_CustomerServiceIssueModel.ctCustomerServiceIssueStatusID = IssueStatus.ClosedInvalid) Then
                        WICTask.CloseCustomerServiceIssueWICTask(m_CustomerServiceIssueModel.ID)
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueClosedInvalid)
                    Else
                        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueEdited)
                    End If

                    ' If it comes from Investigation Main page, redirect back to Investigation page
                    If m_InvestigationID.HasValue Then
                        ' Navigation returns to the investigation the page was opened from, built
                        ' from a fresh load of that investigation.
                        Dim objInvestigation As Model.Investigation = Model.Investigation.GetInvestigation(m_InvestigationID.Value)
                        Dim VendorInvestigation As VendorInvestigation = New VendorInvestigation(objInvestigation)
                        ' Send back navigate event
                        Dim Payload As Events.NavMgrNavigationPayload = New Events.NavMgrNavigationPayload() With {.View = "VendorInvestigation", .ViewModel = VendorInvestigation}
                        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(Payload)
                    Else
                        ' Send back navigate event
                        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
                    End If

#End Region

                End If
                ' Navigation events and messages are published before this point. PageIsDirty and
                ' SetReRunSearchFlag follow Complete, so a failure leaves the page dirty and
                ' raises no event.
                scope.Complete()

                'Turns the page dirty flag off.
                PageIsDirty = False
                RaiseEvent SetReRunSearchFlag()
            End Using
        Catch ex As Exception
            'Exception will be logged at the servie layer, Unity Interception.
            'Transaction is automatically rolled back.
            Throw
        End Try
    End Sub

    Private Sub AssociateReportedAboutVendorWithInvestigation(ByVal VendorID As Integer)
        ' Applies the investigation checkbox to the model for the given vendor. Checked, it reuses
        ' the vendor's open investigation when GetExistingOpenInvestigation returns one.
        ' Unchecked, it clears the model's InvestigationID. The result is stored only by the
        ' InsertOrUpdate call that follows in save.
        If (m_IsVendorAssociatedWithInvestigation = True) Then
            Dim existingOpenInvestigation As Model.Investigation = Model.Investigation.GetExistingOpenInvestigation(VendorID)
            If (existingOpenInvestigation IsNot Nothing) Then
                'Associate vendor with an existing open investigation case.
                m_CustomerServiceIssueModel.InvestigationID = existingOpenInvestigation.ID
            Else
                'Create a new investigation case and associate the vendor to the new case.
                Dim _caseNumber As String = Model.Investigation.GetNewInvestigationCaseNumber(VendorID)
                ' A new case gets a number from GetNewInvestigationCaseNumber, is opened today
                ' with no closed date, and is saved inside the caller's transaction before its ID
                ' is linked.
                Dim _newInvestigation As Model.Investigation = New Model.Investigation
                With _newInvestigation
                    .VendorID = VendorID
                    .CaseNumber = _caseNumber
                    .OpenedDate = TormevoDate.Today
                    .ClosedDate = Nothing
                    .lkInvestigationStatusID = 1    'Open Status
                    .ctNonAnalysisOpenInvestigationReasonID = 2    'Manual Investigation
                End With
                _newInvestigation = _newInvestigation.Save
                m_CustomerServiceIssueModel.InvestigationID = _newInvestigation.ID
            End If
        Else
            'The user removed the check from the "Associated with Investigation" on the save.
            'This should remove the vendor from the investigation report.
            m_CustomerServiceIssueModel.InvestigationID = Nothing
        End If
    End Sub

    Private Sub OnMessageBoxOkcancel(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes opens an assignment popup for the just-saved model, and its save then navigates back
        ' through OnSaveAssignment. No posts the created message and goes back at once. Any other
        ' result leaves the page as it is.
        If Param.Result = MessageBoxResult.Yes Then
            ' Create popup window
            m_CustomerServiceIssueAssignmentPopup = New CustomerServiceIssueAssignmentPopup(m_CustomerServiceIssueModel, IsNewCustomerServiceIssue, True)

            ' Add event handlers
            AddHandler m_CustomerServiceIssueAssignmentPopup.SaveButtonClicked, AddressOf OnSaveAssignment

            ' Pass messagebox vm to popup assignment control so that it could bind to it
            Me.MessageBoxVM = m_MessageboxVM
            m_CustomerServiceIssueAssignmentPopup.MessageBoxVM = Me.MessageBoxVM

            'Sets the CustomerServiceIssueAssignmentPopup property
            m_CustomerServiceIssueAssignmentPopup.ShowPopup = True
            RaisePropertyChanged("CustomerServiceIssueAssignmentPopup")
        ElseIf Param.Result = MessageBoxResult.No Then
            ' Send PostStatusMessage
            PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreated & CStr(m_CustomerServiceIssueModel.ID))

            ' Send back navigate event
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The assignee text is not used here; the handler only reports creation with the issue ID and
    ''' leaves the page.
    ''' </summary>
    Private Sub OnSaveAssignment(ByVal AssignedTo As String)
        ' SendPostStatusMessage
        PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreated & CStr(m_CustomerServiceIssueModel.ID))

        ' Send back navigate event
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Prepares a new issue: read-only when the user lacks update access, today as creation and
    ''' incident date, status preset to the configured status named "Open", and selection handlers
    ''' for the search popups. IsPageLoading is True while this runs.
    ''' </summary>
    Private Sub InitializeOne()
        IsPageLoading = True

        ' A new issue depends only on general update access; confidentiality cannot apply yet.
        m_PageReadOnly = Not SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True)

        ' Get list of IssueStatus
        m_IssueStatuses = ConfigurationVM.CustomerServiceIssueStatuses

        ' The creation date is set through the field before IncidentDate goes through its setter.
        ' That setter then has a date to compare with and produces the first target: today plus 30
        ' days, because no type is selected yet.
        m_IssueCreationDate = New Nullable(Of Date)(TormevoDate.Today)
        Me.IncidentDate = New Nullable(Of Date)(TormevoDate.Today)

        ' Default issue status to Open
        If m_IssueStatuses IsNot Nothing Then m_SelectedIssueStatus = (From _status In m_IssueStatuses Where _status.Name = "Open" Select _status).SingleOrDefault()

        ' Hook up popup
        ' Handle Reported By participant search
        ' Family popup
        AddHandler m_CustomerServiceReportedByFamilySearch.SelectedParticipant, AddressOf OnReportedByFamilySearchResultSelected
        ' Only the two family searches get a cancel handler; the vendor and staff searches are
        ' wired for selection only.
        AddHandler m_CustomerServiceReportedByFamilySearch.OnCanceledClicked, AddressOf OnReportedByFamilySearchCancelled
        ' Vendor Search
        AddHandler m_CustomerServiceReportedByVendorSearch.SelectedVendor, AddressOf OnReportedByVendorSearchResultSelected
        ' WIC Staff Search
        AddHandler m_CustomerServiceReportedByWICStaffSearch.SelectedAppUser, AddressOf OnReportedByWICSearchResultSelected

        ' Handle Reported About participant search
        ' Family popup
        AddHandler m_CustomerServiceReportedAboutFamilySearch.SelectedParticipant, AddressOf OnReportedAboutFamilySearchResultSelected
        AddHandler m_CustomerServiceReportedAboutFamilySearch.OnCanceledClicked, AddressOf OnReportedAboutFamilySearchCancelled
        ' Vendor Search
        AddHandler m_CustomerServiceReportedAboutVendorSearch.SelectedVendor, AddressOf OnReportedAboutVendorSearchResultSelected
        ' WIC Staff Search
        AddHandler m_CustomerServiceReportedAboutWICStaffSearch.SelectedAppUser, AddressOf OnReportedAboutWICSearchResultSelected

        ' Re Populate StateAgencies,clinics and LocalAgencies
        If ((m_AllStateAgenciesForUser Is Nothing) OrElse (m_AllStateAgenciesForUser.Count = 0)) Then
            ' Loaded only when the state agency list is missing or empty; local agencies and
            ' clinics are reloaded along with it.
            GetAllClinicWorkLocationForUser()
        End If

        IsPageLoading = False

    End Sub

    ''' <summary>
    ''' Fills the form from a summary: status, dates, description and confidentiality come from it,
    ''' while the full model is reloaded by ID for audit, assignment and investigation data. Each
    ''' party kind is taken from the first populated ID in a fixed order. Party flags are written to
    ''' fields, because with the loaded model the IsReportedBy* and IsReportedAbout* setters ignore
    ''' changes.
    ''' </summary>
    Private Sub InitializeTwo(ByVal CustomerServiceIssue As CustomerServiceIssueVM)

        ' Set the title if it is existing Customer Service Issue
        m_Header = "Edit Customer Service Issue"

        ' Change the field to Editable if existing issue.
        m_IsIssueTypeEnabled = True

        ' set the field of IsissueUnresolved to disable the control relevant to other reasons.
        If CustomerServiceIssue.IssueStatusID = IssueStatus.Resolved Or CustomerServiceIssue.IssueStatusID = IssueStatus.ClosedInvalid Then
            ' Resolved and Closed Invalid issues open with the type list, comments and checkbox
            ' locked, and the header reads View.
            m_IsIssueUnResolved = False
            m_Header = "View Customer Service Issue"
        Else
            m_IsIssueUnResolved = True
        End If

        ' Copy over SearchableCustomerSrvIssue to a class var 
        m_ExistingCustomerServiceIssue = CustomerServiceIssue

        ' Get service issue data
        m_IssueIdentifier = m_ExistingCustomerServiceIssue.ID
        m_IssueDescription = m_ExistingCustomerServiceIssue.Description
        m_IsConfidential = m_ExistingCustomerServiceIssue.IsConfidential
        m_IssueCreationDate = m_ExistingCustomerServiceIssue.IssueCreationDate
        m_IncidentDate = m_ExistingCustomerServiceIssue.IncidentDate
        '24943 Fix: If Issue is confidential and user does not have access to Confidential Issue then the page will be read-only.
        If m_IsConfidential And Not SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssueConfidential, True) Then
            ' A confidential issue needs confidential-issue update access on top of general
            ' access; without it the page is read-only.
            m_PageReadOnly = True
        Else
            m_PageReadOnly = Not SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True)
        End If

        If m_ExistingCustomerServiceIssue.TargetResolutionDate IsNot Nothing Then
            m_TargetResolutionDate = m_ExistingCustomerServiceIssue.TargetResolutionDate
        End If

        ' Get list of IssueStatus
        m_IssueStatuses = ConfigurationVM.CustomerServiceIssueStatuses

        'Get the created by details from reported customer service issue.
        Me.CreatedBy = m_ExistingCustomerServiceIssue.CreatedBy
        ' Get issue status
        If m_IssueStatuses IsNot Nothing Then m_SelectedIssueStatus = (From _Status In m_IssueStatuses _
                                                                 Where _Status.ID = m_ExistingCustomerServiceIssue.IssueStatusID _
                                                                 Select _Status).SingleOrDefault()


        ' The assignee text comes from the summary, which InitializeThree builds as "role of
        ' place".
        m_CurrentlyIssueAssignedTo = m_ExistingCustomerServiceIssue.CurrentlyAssignedTo

        ' Get existing service issue
        m_CustomerServiceIssueModel = Model.CustomerServiceIssue.GetCustomerServiceIssueByID(m_ExistingCustomerServiceIssue.ID)
        ' Populate audit detials
        InitializeAuditDetails(m_CustomerServiceIssueModel)

        ' Reported By
        m_IsReportedBy = True
        ' The reporter is the first populated ID in the order family, vendor, WIC staff, other
        ' text; none of them means anonymous. Entities go through their setters so the address and
        ' contact properties refresh, while ID texts and captions go to fields so the typed-ID
        ' lookups do not run again.
        If (m_ExistingCustomerServiceIssue.IssueReportedByFamilyID.HasValue) Then
            m_IsReportedByFamily = True
            Me.SelectedReportedByFamily = Model.Family.GetFamily(m_ExistingCustomerServiceIssue.IssueReportedByFamilyID.Value)
            m_SelectedReportedByWICID = m_SelectedReportedByFamily.WicId
            m_ReportedBySearchName = "Search Family"
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedByVendorID.HasValue) Then
            m_IsReportedByVendor = True
            Me.SelectedReportedByVendor = Model.Vendor.GetVendor(m_ExistingCustomerServiceIssue.IssueReportedByVendorID.Value)

            ' Applies the same WicId or ApplicationId choice as typed vendor IDs, so a loaded
            ' vendor appears as it would after typing.
            If (m_SelectedReportedByVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized) Then
                m_SelectedReportedByVendorID = m_SelectedReportedByVendor.WicId
            Else
                m_SelectedReportedByVendorID = m_SelectedReportedByVendor.ApplicationId
            End If
            m_ReportedBySearchName = "Search Vendor"
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedByWICStaffID.HasValue) Then
            m_IsReportedByWicStaff = True
            Me.SelectedReportedByWICStaff = New AppUserVM(Model.AppUser.GetUser(m_ExistingCustomerServiceIssue.IssueReportedByWICStaffID.Value))
            m_SelectedReportedByWICStaffUserName = m_SelectedReportedByWICStaff.UserName
            m_ReportedBySearchName = "Search WIC Staff"
        ElseIf (Not String.IsNullOrEmpty(m_ExistingCustomerServiceIssue.IssueReportedByOther)) Then
            m_IsReportedByOther = True
            ' The text goes through the setter, which marks the page dirty; the final PageIsDirty
            ' = False undoes that.
            Me.ReportedByOther = m_ExistingCustomerServiceIssue.IssueReportedByOther
        Else
            ' No stored reporter ID or text means the issue was saved without a complainer row.
            m_IsReportedByAnonymous = True
        End If

        ' Reported About
        m_IsReportedAbout = True
        ' The subject is the first populated value in the order family, vendor, WIC staff, other,
        ' policy, state, local agency, clinic. Each branch also narrows m_IssueTypes to its
        ' category plus CivilRight; with no match, m_IssueTypes stays Nothing.
        If (m_ExistingCustomerServiceIssue.IssueReportedAboutFamilyID.HasValue) Then
            m_IsReportedAboutFamily = True
            Me.SelectedReportedAboutFamily = Model.Family.GetFamily(m_ExistingCustomerServiceIssue.IssueReportedAboutFamilyID.Value)
            m_SelectedReportedAboutWICID = m_SelectedReportedAboutFamily.WicId
            m_ReportedAboutSearchName = "Search Family"
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.Family OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedAboutVendorID.HasValue) Then
            m_IsReportedAboutVendor = True
            Me.SelectedReportedAboutVendor = Model.Vendor.GetVendor(m_ExistingCustomerServiceIssue.IssueReportedAboutVendorID.Value)

            If (m_SelectedReportedAboutVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Authorized) Then
                m_SelectedReportedAboutVendorID = m_SelectedReportedAboutVendor.WicId
            Else
                m_SelectedReportedAboutVendorID = m_SelectedReportedAboutVendor.ApplicationId
            End If

            m_ReportedAboutSearchName = "Search Vendor"
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.Vendor OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedAboutWicStaffID.HasValue) Then
            m_IsReportedAboutWicStaff = True

            Me.SelectedReportedAboutWICStaff = New AppUserVM(Model.AppUser.GetUser(m_ExistingCustomerServiceIssue.IssueReportedAboutWicStaffID.Value))
            m_SelectedReportedAboutWICStaffUserName = m_SelectedReportedAboutWICStaff.UserName
            m_ReportedAboutSearchName = "Search WIC Staff"
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.WICStaff OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (Not String.IsNullOrEmpty(m_ExistingCustomerServiceIssue.IssueReportedAboutOther)) Then
            m_IsReportedAboutOther = True
            Me.ReportedAboutOther = m_ExistingCustomerServiceIssue.IssueReportedAboutOther
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.Other OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (Not String.IsNullOrEmpty(m_ExistingCustomerServiceIssue.IssueReportedAboutPolicyAndProcedure)) Then
            m_IsReportedAboutPolicyAndProcedure = True
            Me.ReportedAboutPolicyAndProcedure = m_ExistingCustomerServiceIssue.IssueReportedAboutPolicyAndProcedure
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.PolicyAndProcedure OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedAboutStateID.HasValue) Then
            m_IsReportedAboutLocation = True
            ' The setter loads the user's state agencies and preselects the first; the next line
            ' then replaces that with the entry matching the stored ID, or Nothing when the user's
            ' list lacks it.
            Me.IsLocationStateWide = True
            m_SelectedStateAgency = (From _Item In StateAgencies Where _Item.ID = m_ExistingCustomerServiceIssue.IssueReportedAboutStateID.Value).SingleOrDefault()
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.Location OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedAboutLocalAgencyID.HasValue) Then
            m_IsReportedAboutLocation = True
            ' Setting the scope first also fills m_AllLocalAgenciesForUser, which the
            ' LocalAgencies query on the next line needs because that property does not load on
            ' demand.
            Me.IsLocationLocalAgency = True
            m_SelectedLocalAgency = (From _Item In LocalAgencies Where _Item.ID = m_ExistingCustomerServiceIssue.IssueReportedAboutLocalAgencyID.Value).SingleOrDefault()
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.Location OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        ElseIf (m_ExistingCustomerServiceIssue.IssueReportedAboutClinicID.HasValue) Then
            m_IsReportedAboutLocation = True
            ' Setting the clinic scope first fills the clinic list that the query on the next line
            ' reads.
            Me.IsLocationClinic = True
            m_SelectedClinic = (From _Item In Clinics Where _Item.ID = m_ExistingCustomerServiceIssue.IssueReportedAboutClinicID.Value).SingleOrDefault()
            m_IssueTypes = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_IssueType) _IssueType.IssueTypeCategory = IssueTypeCategory.Location OrElse _IssueType.IssueTypeCategory = IssueTypeCategory.CivilRight).ToList()
        End If

        ' The stored type is looked up within the filtered list, so a type outside the subject's
        ' categories leaves SelectedIssueType Nothing.
        If m_IssueTypes IsNot Nothing Then m_SelectedIssueType = (From _Type In m_IssueTypes _
                                                    Where _Type.ID = m_ExistingCustomerServiceIssue.IssueTypeID _
                                                    Select _Type).SingleOrDefault()
        If (m_CustomerServiceIssueModel IsNot Nothing) Then
            ' The button captions reflect whether the stored model already has an assignment or a
            ' related issue.
            If m_CustomerServiceIssueModel.CustomerServiceIssueAssignmentID.HasValue Then
                AssignButtonContent = "Reassign Issue"
            Else
                AssignButtonContent = "Assign Issue"
            End If

            If m_CustomerServiceIssueModel.CustomerServieIssueRelatedID.HasValue Then
                AssociateButtonContent = "Reassociate Issue "

            Else
                AssociateButtonContent = "Associate Issue"
            End If

            ' Written to the field, so the authorization check in the property setter does not run
            ' for a stored link.
            If (m_CustomerServiceIssueModel.InvestigationID.HasValue = True) Then
                m_IsVendorAssociatedWithInvestigation = True
            Else
                m_IsVendorAssociatedWithInvestigation = False
            End If

        End If

        ' Set page is dirty to false
        PageIsDirty = False


    End Sub
    ''' <summary>
    ''' Loads the issue by ID and rebuilds the summary that InitializeTwo expects, including its
    ''' display strings, then hands it over. When no issue has that ID, only the access flag and
    ''' location lists are set.
    ''' </summary>
    Private Sub InitializeThree(ByVal CustomerServiceIssueID As Integer)
        m_PageReadOnly = Not SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, True)
        ' Re Populate StateAgencies,clinics and LocalAgencies
        If ((m_AllStateAgenciesForUser Is Nothing) OrElse (m_AllStateAgenciesForUser.Count = 0)) Then
            GetAllClinicWorkLocationForUser()
        End If

        ' Get issue data
        Dim issueModel As Model.CustomerServiceIssue = Model.CustomerServiceIssue.GetCustomerServiceIssueByID(CustomerServiceIssueID)

        ' Everything after this depends on the model existing; a missing issue leaves the form
        ' unfilled.
        If issueModel IsNot Nothing Then

            ' Populate audit detials
            InitializeAuditDetails(issueModel)
            Dim value As New CustomerServiceIssueVM
            With value
                .ID = issueModel.ID
                .IssueID = issueModel.ID
                .IsCivilRightIssue = issueModel.IsCivilRightsIssue
                ' The creator's name is filled only when both the user and their person record
                ' exist.
                Dim _user As Model.AppUser = Model.ComplianceBuy.GetPersonByID(issueModel.CreatedByAppUserID)
                'Grid: If the user created is not exists in system, It should not display any value
                If _user IsNot Nothing AndAlso _user.Person IsNot Nothing Then
                    ' Otherwise CreatedBy stays empty and IsCreatedByVisible hides the row.
                    .CreatedBy = _user.Person.FullName
                End If
                If issueModel.IsCivilRightsIssue Then
                    .CivilRightIndicator = "Yes"
                Else
                    .CivilRightIndicator = "No"
                End If
                .IssueCreationDate = issueModel.IssueCreatedDate.ToShortDateString()
                .IncidentDate = issueModel.IncidentDate.ToShortDateString()
                If issueModel.TargetResolutionDate.HasValue Then .TargetResolutionDate = issueModel.TargetResolutionDate.ToString
                .IssueTypeID = issueModel.lkCustomerServiceIssueTypeID
                ' The stored type and status IDs must exist in configuration, because .Name is
                ' read from the SingleOrDefault result.
                .IssueType = (From _Item In ConfigurationVM.CustomerServiceIssueTypes
                                  Where _Item.ID = issueModel.lkCustomerServiceIssueTypeID Select _Item).SingleOrDefault.Name
                .IssueStatusID = issueModel.ctCustomerServiceIssueStatusID
                .Status = (From _Item In ConfigurationVM.CustomerServiceIssueStatuses
                    Where _Item.ID = issueModel.ctCustomerServiceIssueStatusID Select _Item).SingleOrDefault.Name
                .IsConfidential = issueModel.IsConfidential
                If issueModel.IsConfidential Then
                    .Confidentiality = "Yes"
                Else
                    .Confidentiality = "No"
                End If
                If issueModel.CustomerServiceIssueAssignmentID.HasValue Then .IssueAssignmentID = issueModel.CustomerServiceIssueAssignmentID.Value
                .CreateCaseFile = issueModel.CreateCaseFile
                .Description = issueModel.Description

                ' Shown as "role of place": role R at clinic C gives "R of C". The place is the
                ' clinic, else the local agency, else the state agency; without a role name the
                ' text stays unset.
                If issueModel.CustomerServiceIssueAssignment IsNot Nothing Then
                    Dim _CustomerServiceIssueAssignment As Model.CustomerServiceIssueAssignment = issueModel.CustomerServiceIssueAssignment
                    Dim _Role As String = Nothing

                    ' All roles, local agencies and clinics are fetched to resolve names, while
                    ' the state agency name comes from the user's own list.
                    Dim _Roles As IList(Of AppRole) = Model.CustomerServiceIssue.GetAppRoles
                    If _CustomerServiceIssueAssignment.AppRoleID.HasValue Then _Role = (From _AppRole In _Roles Where _AppRole.ID = _CustomerServiceIssueAssignment.AppRoleID.Value Select _AppRole.Name).SingleOrDefault

                    Dim _LocalAgencies As IList(Of LocalAgency) = Model.CustomerServiceIssue.GetLocalAgencies
                    Dim _Clinics As IList(Of Model.Clinic) = Model.CustomerServiceIssue.GetAllClinics

                    ' A missing role name leaves CurrentlyAssignedTo unset even when a place is
                    ' present.
                    If Not String.IsNullOrEmpty(_Role) Then
                        If _CustomerServiceIssueAssignment.ClinicID.HasValue Then
                            Dim _Clinic As String = (From Clinic In _Clinics Where Clinic.ID = _CustomerServiceIssueAssignment.ClinicID.Value Select Clinic.DisplayName).SingleOrDefault
                            .CurrentlyAssignedTo = String.Format("{0} of {1}", _Role, _Clinic)
                        ElseIf _CustomerServiceIssueAssignment.LocalAgencyID.HasValue Then
                            Dim _LocalAgency As String = (From LA In _LocalAgencies Where LA.ID = _CustomerServiceIssueAssignment.LocalAgencyID.Value Select LA.DisplayName).SingleOrDefault
                            .CurrentlyAssignedTo = String.Format("{0} of {1}", _Role, _LocalAgency)
                        ElseIf _CustomerServiceIssueAssignment.StateAgencyID.HasValue Then
                            ' Reads StateAgencies, which loads the user's lists on demand if they
                            ' are not yet present.
                            Dim _stateAgency As String = (From State As StateAgencyVM In StateAgencies Where State.ID = _CustomerServiceIssueAssignment.StateAgencyID.Value Select State.StateAgencyName).SingleOrDefault
                            .CurrentlyAssignedTo = String.Format("{0} of {1}", _Role, _stateAgency)
                        End If
                    End If
                End If

                ' The summary records the link and its ID; InitializeTwo sets the checkbox from
                ' the reloaded model's InvestigationID.
                If issueModel.InvestigationID.HasValue Then
                    .InvestigationID = issueModel.InvestigationID.Value
                    .IsAssociatedWithInvestigation = True
                Else
                    .IsAssociatedWithInvestigation = False
                End If
                ' Reported by
                If (issueModel.CustomerServiceIssueComplainer IsNot Nothing) Then
                    ' The complainer row supplies both a display string, such as "Family ID: …;
                    ' name", and the kind-specific ID that InitializeTwo reads.
                    Dim complainer As CustomerServiceIssueParty = issueModel.CustomerServiceIssueComplainer
                    If (complainer IsNot Nothing) Then
                        .ComplainerID = complainer.ID
                        If (complainer.FamilyID.HasValue) Then
                            Dim Family As Model.Family = Model.Family.GetFamily(complainer.FamilyID.Value)
                            If (Family IsNot Nothing) Then
                                If (Family.ParentGuardian1 IsNot Nothing) Then
                                    .IssueReportedBy = String.Format("Family ID: {0};  {1}", Family.WicId, Family.ParentGuardian1.FullName)
                                End If
                            End If
                            .IssueReportedByFamilyID = complainer.FamilyID.Value
                        ElseIf (complainer.VendorID.HasValue) Then
                            Dim Vendor As Model.Vendor = Model.Vendor.GetVendor(complainer.VendorID.Value)
                            If (Vendor IsNot Nothing) Then
                                .IssueReportedBy = String.Format("Vendor ID: {0};  {1}", Vendor.WicId, Vendor.Name)
                            End If
                            .IssueReportedByVendorID = complainer.VendorID.Value
                        ElseIf (complainer.AppUserID.HasValue) Then
                            Dim AppUserVM As AppUserVM = New AppUserVM(Model.AppUser.GetUser(complainer.AppUserID.Value))
                            If (AppUserVM IsNot Nothing) Then
                                .IssueReportedBy = String.Format("WIC Staff User ID: {0};  {1}", AppUserVM.UserName, AppUserVM.PersonName)
                            End If
                            .IssueReportedByWICStaffID = complainer.AppUserID.Value
                        ElseIf (Not String.IsNullOrEmpty(complainer.Other)) Then
                            .IssueReportedBy = String.Format("Other: {0}", complainer.Other)
                            .IssueReportedByOther = complainer.Other
                        End If
                    End If
                Else
                    ' No complainer row is read as anonymous, matching save, which writes none for
                    ' that kind.
                    .IssueReportedBy = "Anonymous"
                    .IssueReportedByAnonymous = True
                End If

                ' Reported about
                If (issueModel.CustomerServiceIssueComplainee IsNot Nothing) Then
                    ' Labels for state agencies, local agencies and clinics come only from the
                    ' user's own lists. A place outside them keeps its ID but gets no label.
                    Dim complainee As CustomerServiceIssueParty = issueModel.CustomerServiceIssueComplainee

                    ' Reported about
                    If (complainee IsNot Nothing) Then
                        .ComplainteeID = complainee.ID
                        If (complainee.FamilyID.HasValue) Then
                            Dim Family As Model.Family = Model.Family.GetFamily(complainee.FamilyID.Value)
                            If (Family IsNot Nothing) Then
                                If (Family.ParentGuardian1 IsNot Nothing) Then
                                    .IssueReportedAbout = String.Format("Family ID: {0};  {1}", Family.WicId, Family.ParentGuardian1.FullName)
                                End If
                            End If
                            .IssueReportedAboutFamilyID = complainee.FamilyID.Value
                        ElseIf (complainee.VendorID.HasValue) Then
                            Dim Vendor As Model.Vendor = Model.Vendor.GetVendor(complainee.VendorID.Value)
                            If (Vendor IsNot Nothing) Then
                                .IssueReportedAbout = String.Format("Vendor ID: {0};  {1}", Vendor.WicId, Vendor.Name)
                            End If
                            .IssueReportedAboutVendorID = complainee.VendorID.Value
                        ElseIf (complainee.AppUserID.HasValue) Then
                            Dim AppUserVM As AppUserVM = New AppUserVM(Model.AppUser.GetUser(complainee.AppUserID.Value))
                            If (AppUserVM IsNot Nothing) Then
                                .IssueReportedAbout = String.Format("WIC Staff User ID: {0};", AppUserVM.UserName, AppUserVM.PersonName)
                            End If
                            .IssueReportedAboutWicStaffID = complainee.AppUserID.Value
                        ElseIf (Not String.IsNullOrEmpty(complainee.Other)) Then
                            .IssueReportedAbout = String.Format("Other: {0}", complainee.Other)
                            .IssueReportedAboutOther = complainee.Other
                        ElseIf (Not String.IsNullOrEmpty(complainee.PolicyAndProcedure)) Then
                            .IssueReportedAbout = String.Format("Policy & Procedure: {0}", complainee.PolicyAndProcedure)
                            .IssueReportedAboutPolicyAndProcedure = complainee.PolicyAndProcedure
                        ElseIf (complainee.StateID.HasValue) Then
                            ' InitializeTwo matches this ID against the same list, so it finds no
                            ' selection either when the user lacks that state agency.
                            Dim col As StateAgencyVM = (From _Item In StateAgencies Where _Item.ID = complainee.StateID.Value).SingleOrDefault
                            If col IsNot Nothing Then .IssueReportedAbout = String.Format("State Agency: {0}", col.StateAgencyName)
                            .IssueReportedAboutStateID = complainee.StateID
                        ElseIf (complainee.LocalAgemcyID.HasValue) Then
                            Dim col As LocalAgencyVM = (From _Item In LocalAgencies Where _Item.ID = complainee.LocalAgemcyID.Value).SingleOrDefault
                            If (col IsNot Nothing) Then .IssueReportedAbout = String.Format("Local Agency: {0}", col.LocalAgencyName)
                            .IssueReportedAboutLocalAgencyID = complainee.LocalAgemcyID
                        ElseIf (complainee.ClinicID.HasValue) Then
                            Dim col As ClinicVM = (From _Item In Clinics Where _Item.ID = complainee.ClinicID.Value).SingleOrDefault
                            If (col IsNot Nothing) Then .IssueReportedAbout = String.Format("Clinic: {0}", col.ClinicName)
                            .IssueReportedAboutClinicID = complainee.ClinicID
                        End If
                    End If
                End If
            End With

            ' Load up existing Customer Service Issue
            Me.InitializeTwo(value)

            ' Cleared again after loading, because setters called during InitializeTwo mark the
            ' page dirty.
            PageIsDirty = False
        End If
    End Sub

    ''' <summary>
    ''' OnCancelRaiseEvent is turned on so cancelling reaches OnReportedByFamilySearchCancelled,
    ''' which hides the popup.
    ''' </summary>
    Private Sub OnReportedByFamilySearch(ByVal Navigate As Object)
        Me.CustomerServiceReportedByFamilySearch.OnCancelRaiseEvent = True
        Me.CustomerServiceReportedByFamilySearch.IsLocationClinic = True
        Me.CustomerServiceReportedByFamilySearch.ShowPopup = True
    End Sub

    Private Sub OnReportedByFamilySearchCancelled()
        ' Hide popup
        Me.CustomerServiceReportedByFamilySearch.ShowPopup = False
    End Sub

    Private Sub OnReportedByVendorSearch(ByVal Navigate As Object)
        Me.CustomerServiceReportedByVendorSearch.ShowPopup = True
    End Sub

    ''' <summary>
    ''' The staff search opens with IsUserEditable set to False.
    ''' </summary>
    Private Sub OnReportedByWICStaffSearch(ByVal Navigate As Object)
        Me.CustomerServiceReportedByWICStaffSearch.IsUserEditable = False
        Me.CustomerServiceReportedByWICStaffSearch.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Same setup as the reporter family search, on the subject instance.
    ''' </summary>
    Private Sub OnReportedAboutFamilySearch(ByVal Navigate As Object)
        Me.CustomerServiceReportedAboutFamilySearch.OnCancelRaiseEvent = True
        Me.CustomerServiceReportedAboutFamilySearch.IsLocationClinic = True
        Me.CustomerServiceReportedAboutFamilySearch.ShowPopup = True
    End Sub

    Private Sub OnReportedAboutFamilySearchCancelled()
        ' Hide popup
        Me.CustomerServiceReportedAboutFamilySearch.ShowPopup = False
    End Sub

    Private Sub OnReportedAboutVendorSearch(ByVal Navigate As Object)
        Me.CustomerServiceReportedAboutVendorSearch.ShowPopup = True
    End Sub

    Private Sub OnReportedAboutWICStaffSearch(ByVal Navigate As Object)
        Me.CustomerServiceReportedAboutWICStaffSearch.IsUserEditable = False
        Me.CustomerServiceReportedAboutWICStaffSearch.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Prefers the subject family's WIC ID over the reporting family's. The new case file view
    ''' model is published on VendorServicesNavigateEvent under the view name "CaseFile".
    ''' </summary>
    Private Sub OnCreateCaseFile(ByVal Navigate As Object)
        Dim _caseFileModel As Model.CaseFile
        Dim _wicID As String = String.Empty

        If Me.m_SelectedReportedAboutWICID IsNot Nothing Then
            'The WIC ID of the family that is being reported about.
            _wicID = Me.m_SelectedReportedAboutWICID
        ElseIf Me.m_SelectedReportedByWICID IsNot Nothing Then
            'The WIC ID of the family that is reporting about something. 
            _wicID = Me.m_SelectedReportedByWICID
        ElseIf Me.m_ReportedByOther IsNot Nothing Then
            _wicID = Me.m_SelectedReportedAboutWICID
        End If

        ' CreateCaseFile receives whichever WIC ID was chosen above, starting from String.Empty.
        _caseFileModel = Model.CaseFile.CreateCaseFile(_wicID)
        Dim _CaseFileViewModel As CaseFile = New CaseFile(_caseFileModel)

        'Sends it to the eventaggregator.
        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().
                    Publish(New Events.NavMgrNavigationPayload With {.View = "CaseFile", .ViewModel = _CaseFileViewModel})
    End Sub

    ''' <summary>
    ''' Reloads the full family by FamilyID and stores the search result's WIC ID in the field,
    ''' bypassing the ID setter's lookup. It records the ID for save, closes the popup and then
    ''' raises the change so the ID box updates.
    ''' </summary>
    Private Sub OnReportedByFamilySearchResultSelected(ByVal Participant As FamilySearch_Result)
        SelectedReportedByFamily = Model.Family.GetFamily(Participant.FamilyID)
        m_SelectedReportedByWICID = Participant.WicID
        m_ReportedByID = m_SelectedReportedByFamily.ID
        m_CustomerServiceReportedByFamilySearch.ShowPopup = False

        RaisePropertyChanged("SelectedReportedByWICID")
    End Sub

    ''' <summary>
    ''' The lookup uses the search result's WicID without its first character, while the box shows
    ''' the full WicID; the authorized or ApplicationId rewrite of typed IDs is not applied here. A
    ''' Nothing result only closes the popup.
    ''' </summary>
    Private Sub OnReportedByVendorSearchResultSelected(ByVal Vendor As VendorSearchResult)
        If (Vendor IsNot Nothing) Then
            Dim vndrWICID As String
            ' Substring(1) drops exactly one leading character.
            vndrWICID = Vendor.WicID.Substring(1)
            SelectedReportedByVendor = Model.Vendor.GetVendorByWicID(vndrWICID)
            m_ReportedByID = m_SelectedReportedByVendor.ID
            m_SelectedReportedByVendorID = Vendor.WicID
            m_CustomerServiceReportedByVendorSearch.ShowPopup = False

            RaisePropertyChanged("SelectedReportedByVendorID")
        Else
            m_CustomerServiceReportedByVendorSearch.ShowPopup = False
        End If

    End Sub

    ''' <summary>
    ''' The search result is already a view model, so it is stored directly and its user name fills
    ''' the box without another lookup.
    ''' </summary>
    Private Sub OnReportedByWICSearchResultSelected(ByVal AppUser As AppUserVM)
        SelectedReportedByWICStaff = AppUser
        m_SelectedReportedByWICStaffUserName = AppUser.UserName
        m_ReportedByID = AppUser.ID
        m_CustomerServiceReportedByWICStaffSearch.ShowPopup = False
        RaisePropertyChanged("SelectedReportedByWICStaffUserName")
    End Sub

    Private Sub OnReportedAboutFamilySearchResultSelected(ByVal Participant As FamilySearch_Result)
        SelectedReportedAboutFamily = Model.Family.GetFamily(Participant.FamilyID)
        m_SelectedReportedAboutWICID = Participant.WicID
        m_ReportedAboutID = m_SelectedReportedAboutFamily.ID
        m_CustomerServiceReportedAboutFamilySearch.ShowPopup = False

        RaisePropertyChanged("SelectedReportedAboutWICID")
    End Sub

    ''' <summary>
    ''' Same steps as the reporter vendor result, stored on the subject side.
    ''' </summary>
    Private Sub OnReportedAboutVendorSearchResultSelected(ByVal Vendor As VendorSearchResult)
        If (Vendor IsNot Nothing) Then
            Dim vndrWICID As String
            vndrWICID = Vendor.WicID.Substring(1)
            SelectedReportedAboutVendor = Model.Vendor.GetVendorByWicID(vndrWICID)
            m_ReportedAboutID = m_SelectedReportedAboutVendor.ID
            m_SelectedReportedAboutVendorID = Vendor.WicID
            m_CustomerServiceReportedAboutVendorSearch.ShowPopup = False
            RaisePropertyChanged("SelectedReportedAboutVendorID")
        Else
            m_CustomerServiceReportedAboutVendorSearch.ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the reporter staff result, stored on the subject side.
    ''' </summary>
    Private Sub OnReportedAboutWICSearchResultSelected(ByVal AppUser As AppUserVM)
        SelectedReportedAboutWICStaff = AppUser
        m_SelectedReportedAboutWICStaffUserName = AppUser.UserName
        m_ReportedAboutID = AppUser.ID
        m_CustomerServiceReportedAboutWICStaffSearch.ShowPopup = False
        RaisePropertyChanged("SelectedReportedAboutWICStaffUserName")
    End Sub

    ''' <summary>
    ''' Adds one error per broken rule without stopping, so the summary lists every problem at once.
    ''' It requires a creation date, a status, an incident date no later than creation, a target
    ''' date, a description, a reporter kind and a subject kind with an issue type; each chosen kind
    ''' must then carry its ID, name or text.
    ''' </summary>
    Private Sub Validate()

        ' Each date rule reads the backing field, so an incident date that the view has never read
        ' still counts as missing.
        If Not m_IssueCreationDate.HasValue Then
            AddValidationError("IssueCreationDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueCreatedDate, MessageType.Erratum)
        End If
        'To check the status selection in customer service issue creation table has done or not
        If m_SelectedIssueStatus Is Nothing Then
            AddValidationError("SelectedIssueStatus", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueStatus, MessageType.Erratum)
        End If
        'To check the Incident Date selection in customer service issue creation table has done or not
        If Not m_IncidentDate.HasValue Then
            AddValidationError("IncidentDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentDate, MessageType.Erratum)
        Else
            ' This compares only the date fields, and only when a creation date is set; a
            ' missing one is reported above.
            If m_IssueCreationDate.HasValue AndAlso m_IncidentDate.Value > m_IssueCreationDate.Value Then
                AddValidationError("IncidentDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentDateExceed, MessageType.Erratum)
            End If
        End If
        'To check the Target Resolution Date selection in customer service issue creation table has done or not
        If Not m_TargetResolutionDate.HasValue Then
            AddValidationError("TargetResolutionDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetResolutionDate, MessageType.Erratum)
        End If
        'To check the Description in customer service issue creation table has done or not
        If String.IsNullOrEmpty(m_IssueDescription) Then
            AddValidationError("IssueDescription", StringTable.CustomerServiceIssue.ValidationErrorMessages.Description, MessageType.Erratum)
        End If

        'To check the Reported By Check Box Validations
        If (m_IsReportedByFamily = False) AndAlso (m_IsReportedByVendor = False) AndAlso (m_IsReportedByWicStaff = False) AndAlso (m_IsReportedByOther = False) AndAlso (m_IsReportedByAnonymous = False) Then
            ' All five reporter flags False means no kind was picked; Anonymous counts as a
            ' choice.
            AddValidationError("IsReportedBy", StringTable.CustomerServiceIssue.ValidationErrorMessages.IsReportedBy, MessageType.Erratum)
        End If

        'To check the Reported About Check Box Validations
        If (m_IsReportedAboutFamily = False) AndAlso (m_IsReportedAboutVendor = False) AndAlso (m_IsReportedAboutWicStaff = False) AndAlso (m_IsReportedAboutOther = False) AndAlso (m_IsReportedAboutPolicyAndProcedure = False) AndAlso (m_IsReportedAboutLocation = False) Then
            ' The issue type is demanded only once a subject exists, since the type list is empty
            ' until then.
            AddValidationError("IsReportedAbout", StringTable.CustomerServiceIssue.ValidationErrorMessages.IsReportedAbout, MessageType.Erratum)
        Else
            'To check the Issue Type Radio Button Validation within valid validations
            If m_SelectedIssueType Is Nothing Then
                AddValidationError("SelectedIssueType", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueType, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported by WIC ID
        If (m_IsReportedByFamily = True) Then
            ' Tested on the ID text, which the setters clear after a failed lookup, so a rejected
            ' ID fails here.
            If String.IsNullOrEmpty(m_SelectedReportedByWICID) Then
                AddValidationError("SelectedReportedByWICID", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedReportedByWICID, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported by Vendor ID
        If (m_IsReportedByVendor = True) Then
            If String.IsNullOrEmpty(m_SelectedReportedByVendorID) Then
                AddValidationError("SelectedReportedByVendorID", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedReportedByVendorID, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported by WIC Staff Username
        If (m_IsReportedByWicStaff = True) Then
            If String.IsNullOrEmpty(m_SelectedReportedByWICStaffUserName) Then
                AddValidationError("SelectedReportedByWICStaffUserName", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedReportedByWICStaffUserName, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported by Others
        If (m_IsReportedByOther = True) Then
            If String.IsNullOrEmpty(m_ReportedByOther) Then
                AddValidationError("ReportedByOther", StringTable.CustomerServiceIssue.ValidationErrorMessages.ReportedByOther, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported about WIC ID
        If (m_IsReportedAboutFamily = True) Then
            If String.IsNullOrEmpty(m_SelectedReportedAboutWICID) Then
                AddValidationError("SelectedReportedAboutWICID", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedReportedAboutWICID, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported about Vendor ID
        If (m_IsReportedAboutVendor = True) Then
            If String.IsNullOrEmpty(m_SelectedReportedAboutVendorID) Then
                AddValidationError("SelectedReportedAboutVendorID", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedReportedAboutVendorID, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported about WIC Staff Username
        If (m_IsReportedAboutWicStaff = True) Then
            If String.IsNullOrEmpty(m_SelectedReportedAboutWICStaffUserName) Then
                AddValidationError("SelectedReportedAboutWICStaffUserName", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedReportedAboutWICStaffUserName, MessageType.Erratum)
            End If
        End If

        'To check the Selected Reported about Others
        If (m_IsReportedAboutOther = True) Then
            If String.IsNullOrEmpty(m_ReportedAboutOther) Then
                AddValidationError("ReportedAboutOther", StringTable.CustomerServiceIssue.ValidationErrorMessages.ReportedAboutOther, MessageType.Erratum)
            End If
        End If

        'To check reported about policy and procedure
        If (m_IsReportedAboutPolicyAndProcedure = True) Then
            If String.IsNullOrEmpty(m_ReportedAboutPolicyAndProcedure) Then
                AddValidationError("ReportedAboutPolicyAndProcedure", StringTable.CustomerServiceIssue.ValidationErrorMessages.ReportedAboutPolicyAndProcedure, MessageType.Erratum)
            End If
        End If

        'To check reported about location
        If (m_IsReportedAboutLocation = True) Then
            ' A Location subject needs a scope, plus a selected state agency, local agency or
            ' clinic for that scope.
            If (m_IsLocationStateWide = False) AndAlso (m_IsLocationLocalAgency = False) AndAlso (m_IsLocationClinic = False) Then
                AddValidationError("IsReportedAboutLocation", StringTable.CustomerServiceIssue.ValidationErrorMessages.IsReportedAboutLocation, MessageType.Erratum)
            End If

            If (m_IsLocationStateWide = True) Then
                If (m_SelectedStateAgency Is Nothing) Then
                    AddValidationError("SelectedStateAgency", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedStateAgency, MessageType.Erratum)
                End If
            End If

            If (m_IsLocationLocalAgency = True) Then
                If (m_SelectedLocalAgency Is Nothing) Then
                    AddValidationError("SelectedLocalAgency", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedLocalAgency, MessageType.Erratum)
                End If
            End If

            If (m_IsLocationClinic = True) Then
                If (m_SelectedClinic Is Nothing) Then
                    AddValidationError("SelectedClinic", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedClinic, MessageType.Erratum)
                End If
            End If
        End If

    End Sub

#Region "Scan Document related fields"
    ''' <summary>
    ''' Scanning follows the same access pattern as assignment, with the read-only state passed into
    ''' the check.
    ''' </summary>
    Public ReadOnly Property ScanCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScan, Function() SecurityManager.HasUpdateAccess(SecureAreas.CustomerServiceIssue, Not PageIsReadOnly))
        End Get
    End Property

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    ' Open scanning dialogs (scanner dialog or scanned documents list dialog)
    Private Sub OnScan(ByVal param As Object)

        ' Open scanner dialog
        Me.m_ScanningDialogsVM.OpenScannerDialog(m_CustomerServiceIssueModel.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)

    End Sub
    ''' <summary>
    ''' Scanned documents are written to storage only in save, so adding one marks the page dirty;
    ''' the list button's state is re-read afterwards.
    ''' </summary>
    Private Sub OnScannerSaveButtonPressed()
        ' Check whether scanner has added any documents to CustomerServiceIssue.ScannedDocuments which is a Change to the Page
        Me.PageIsDirty = True

        ' Enable Scanned Document button
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub


    ''' <summary>
    ''' No can-execute here; whether the list can be opened depends on
    ''' IsScannedDocumentListButtonEnabled.
    ''' </summary>
    Public ReadOnly Property ScannedDocumentListCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList)
        End Get
    End Property


    ''' <summary>
    ''' Counts the documents held on the model; False until at least one scan is attached.
    ''' </summary>
    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            If (m_CustomerServiceIssueModel IsNot Nothing) Then
                Return (m_CustomerServiceIssueModel.ScannedDocuments.Count > 0)
            Else
                Return False
            End If
        End Get
    End Property
    ' Show scanned documents list dialog
    Private Sub OnScannedDocumentList(ByVal param As Object)
        Me.m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_CustomerServiceIssueModel.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)

    End Sub

    ''' <summary>
    ''' The list button's state is re-read after the list dialog saves, so it follows the current
    ''' document count.
    ''' </summary>
    Private Sub OnScannedDocumentListSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub
#End Region
#End Region

End Class

' Repeat of CustomerServiceIssueVM (CustomerServiceIssueVM.vb holds the one copy, a superset of these properties); left out of the build.
#If False Then
' Data holder for simplying WCF services
Public Class CustomerServiceIssueVM
    ''' <summary>
    ''' In the summary InitializeThree builds, ID and IssueID both hold the stored issue ID.
    ''' </summary>
    Public Property ID() As Integer ' Customer SrvIssue ID
    Public Property IssueID() As Nullable(Of Integer)
    Public Property IsCivilRightIssue As Boolean
    Public Property CreatedBy As String
    Public Property CivilRightIndicator As String
    ''' <summary>
    ''' Dates are carried as formatted text in this summary shape.
    ''' </summary>
    Public Property IssueCreationDate As String
    Public Property IncidentDate As String
    Public Property TargetResolutionDate As String
    Public Property IssueTypeID As Integer
    Public Property IssueType As String
    Public Property IssueStatusID As Integer
    Public Property Status As String
    Public Property IsConfidential As Boolean
    Public Property Confidentiality As String
    Public Property IssueAssignmentID As Nullable(Of Integer)
    Public Property CreateCaseFile As Boolean
    Public Property Description As String
    Public Property CurrentlyAssignedTo As String
    Public Property InvestigationID As Nullable(Of Integer)
    Public Property IsAssociatedWithInvestigation As Boolean

    ' Reported by
    Public Property ComplainerID() As Integer
    ''' <summary>
    ''' Display text such as "Vendor ID: …;  name", with the kind-specific ID fields alongside.
    ''' </summary>
    Public Property IssueReportedBy() As String
    Public Property IssueReportedByFamilyID As Nullable(Of Integer)
    Public Property IssueReportedByVendorID As Nullable(Of Integer)
    Public Property IssueReportedByWICStaffID As Nullable(Of Integer)
    Public Property IssueReportedByOther As String
    Public Property IssueReportedByAnonymous As Boolean

    ' Reported about
    Public Property ComplainteeID() As Integer
    Public Property IssueReportedAbout() As String
    Public Property IssueReportedAboutFamilyID As Nullable(Of Integer)
    Public Property IssueReportedAboutVendorID As Nullable(Of Integer)
    Public Property IssueReportedAboutWicStaffID As Nullable(Of Integer)
    Public Property IssueReportedAboutOther As String
    Public Property IssueReportedAboutPolicyAndProcedure As String
    Public Property IssueReportedAboutStateID As Nullable(Of Integer)
    Public Property IssueReportedAboutLocalAgencyID As Nullable(Of Integer)
    Public Property IssueReportedAboutClinicID As Nullable(Of Integer)
End Class
#End If
