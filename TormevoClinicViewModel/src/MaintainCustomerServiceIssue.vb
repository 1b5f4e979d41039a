Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Common.WebServices
Imports Tormevo.Model
Imports System.Tuple
Imports System.Reflection

''' <summary>
''' Search screen for customer service issues. It builds a search filter from the fields, pages
''' results through PagingController, and opens the create screen for new or selected issues.
''' </summary>
Public Class MaintainCustomerServiceIssue
    Inherits ViewModelBase

#Region "Members"

    ''' <summary>
    ''' Raw text from the issue ID box. It is parsed only in GetSearchCriteria. For example, "42"
    ''' becomes an issue ID filter of 42, while "42a" or a blank box sends no ID filter and raises
    ''' no validation error.
    ''' </summary>
    Private m_IssueID As String

    ''' <summary>
    ''' The setters keep these three flags exclusive. When all three are False, no location filter
    ''' is applied.
    ''' </summary>
    Private m_IsLocationClinic As Boolean = False
    ''' <summary>
    ''' Initialize and OnClearAllFields set this to True on the field for users without
    ''' ViewAllLocalAgencies and skip the setter, so no validation or notification runs at that
    ''' point. The other two flags are already False when that happens.
    ''' </summary>
    Private m_IsLocationLocalAgency As Boolean = False
    Private m_IsLocationStateWide As Boolean = False
    ''' <summary>
    ''' Lazy caches where Nothing means not loaded yet. StateAgencies, LocalAgencies and Clinics
    ''' fill them from AppUser.LoggedInUser on first read and hand back the same list on later
    ''' reads.
    ''' </summary>
    Private m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private m_AllClinicsForUser As List(Of ClinicVM)
    Private m_LocalAgencies As List(Of LocalAgencyVM)
    Private m_Clinics As List(Of ClinicVM)
    Private m_SelectedStateAgency As StateAgencyVM  'If the user selects state wide then this should be the selected state
    Private m_SelectedLocalAgency As LocalAgencyVM  'If the user selects Local Agency then this should be the selected Local Agency
    Private m_SelectedClinic As ClinicVM             'If the user selects clinic then this should be the selected clinic 
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so a bound list reads no rows instead of a null
    ''' source.
    ''' </summary>
    Private m_LocalAgenciesAssigned As New List(Of LocalAgencyVM)
    ''' <summary>
    ''' Starts empty in the same way. Because it is an ObservableCollection, added or removed items
    ''' notify the view without the whole collection being replaced.
    ''' </summary>
    Private m_ClinicsAssigned As New ObservableCollection(Of ClinicVM)
    ''' <summary>
    ''' The agency chosen in the assigned section. Its setter raises ClinicsAssigned as well as its
    ''' own name.
    ''' </summary>
    Private m_SelectedLocalAgencyAssigned As LocalAgencyVM
    Private m_SelectedClinicAssigned As ClinicVM
    ''' <summary>
    ''' Lookup lists taken from ConfigurationVM in Initialize. OnPageUpdated matches row status and
    ''' type IDs against ConfigurationVM directly, not against these fields.
    ''' </summary>
    Private m_CustomerServiceIssueStatuses As IList(Of Lookup.CustomerServiceIssueStatus)
    Private m_SelectedCustomerServiceIssueStatus As Lookup.CustomerServiceIssueStatus
    Private m_CustomerServiceIssueTypes As IList(Of Lookup.CustomerServiceIssueType)
    Private m_SelectedCustomerServiceIssueType As Lookup.CustomerServiceIssueType
    ''' <summary>
    ''' Filled in Initialize with the roles returned for the logged-in user's ID. The chosen role's
    ''' ID becomes AssignedToRoleID in the criteria.
    ''' </summary>
    Private m_AssignedToRoles As IList(Of AppRole)
    Private m_SelectedAssignedToRole As AppRole
    Private m_IsCivilRightIssue As Boolean
    ''' <summary>
    ''' Range pairs for the filter. Validate accepts a pair when both ends are empty, or when both
    ''' are set and the start is on or before the end. An end without a start is an error, and so is
    ''' a start without an end once a search is attempted.
    ''' </summary>
    Private m_IssueCreationStartDate, m_IssueCreationEndDate As Date?
    Private m_IncidentStartDate, m_IncidentEndDate As Date?
    Private m_TargetResolutionStartDate, m_TargetResolutionEndDate As Date?
    ''' <summary>
    ''' A single date with no partner and no validation. GetSearchCriteria copies it as it is.
    ''' </summary>
    Private m_ResolutionDate As Date?
    ''' <summary>
    ''' Becomes True when the first page arrives, whether or not rows were found. Nothing in this
    ''' class sets it back to False.
    ''' </summary>
    Private m_IsSearchResultsVisible As Boolean
    ''' <summary>
    ''' Replaced with a new list for each page, or Nothing for an empty page. A bound grid therefore
    ''' sees a new object each time rather than changes inside one list.
    ''' </summary>
    Private m_CustomerServiceIssueSearchResults As List(Of CustomerServiceIssueVM)

    ''' <summary>
    ''' Keeps the raw command parameter of the last opened row. The cast to CustomerServiceIssueVM
    ''' happens after this store.
    ''' </summary>
    Private m_SelectedCustomerServiceToBeEdited As Object
    ''' <summary>
    ''' Set by the create and edit screens; read and reset in OnPageLoad.
    ''' </summary>
    Private m_ReRunSearchFlag As Boolean = False
    ''' <summary>
    ''' Records found for the typed or picked IDs. The ID setters' lookups and the popup handlers
    ''' set them, and a change of reporter choice leaves them in place.
    ''' </summary>
    Private m_SelectedReportedByFamily As Family
    Private m_SelectedReportedByWICStaff As AppUserVM
    Private m_SelectedReportedByVendor As Model.Vendor
    ''' <summary>
    ''' The reported-about counterparts follow the same rules through their own ID setters and
    ''' popups.
    ''' </summary>
    Private m_SelectedReportedAboutFamily As Family
    Private m_SelectedReportedAboutWICStaff As AppUserVM
    Private m_SelectedReportedAboutVendor As Model.Vendor
    ''' <summary>
    ''' Loaded in Initialize from CustomerServiceIssue and kept in fields, separate from the
    ''' per-user agency and clinic caches.
    ''' </summary>
    Private m_AllLocalAgencies As IList(Of LocalAgency)
    Private m_AllClinics As IList(Of Model.Clinic)
    Private m_AllRoles As IList(Of AppRole)

    ''' <summary>
    ''' Backing value for TotalRecordCount. It holds the count for the filter most recently passed
    ''' to GetRecordCount.
    ''' </summary>
    Private m_TotalRecordCount As Integer
    ''' <summary>
    ''' Wired to GetPage and GetRecordCount when the field is created, so Initialize can attach its
    ''' handler and filter.
    ''' </summary>
    Private m_PagingController As PagingFilteredDataGridController(Of CustomerServiceIssueSearchCriteria) = New PagingFilteredDataGridController(Of CustomerServiceIssueSearchCriteria)(AddressOf GetPage, New PagingFilteredDataGridController(Of CustomerServiceIssueSearchCriteria).GetRecordCountDelegate(Of CustomerServiceIssueSearchCriteria)(AddressOf GetRecordCount))
    ''' <summary>
    ''' Per-user caches. They are requested with the user's ViewAllLocalAgencies right as the first
    ''' argument, unlike the full lists above, which pass True there.
    ''' </summary>
    Private m_LocalAgenciesForUser As List(Of LocalAgencyVM)
    Private m_ClinicsForUser As List(Of ClinicVM)
#Region "ReportedBy"
    ''' <summary>
    ''' Label text for the two search buttons. The Family, Vendor and WIC Staff choices write it on
    ''' the field and leave the notification to their nameless RaisePropertyChanged call.
    ''' </summary>
    Private m_ReportedBySearchName As String
    Private m_ReportedAboutSearchName As String
    ''' <summary>
    ''' Reporter choice flags. Each setter turns one flag on and the rest off, so at most one is
    ''' True. All five are False at the start and after OnClearAllFields.
    ''' </summary>
    Private m_IsReportedByFamily As Boolean
    Private m_IsReportedByVendor As Boolean
    Private m_IsReportedByWicStaff As Boolean
    Private m_IsReportedByAnonymous As Boolean
    Private m_IsReportedByOther As Boolean
    ''' <summary>
    ''' Set by the reported-about choices and read by CustomerServiceIssueTypes. Initialize moves it
    ''' to NotSelected. Before that it holds the enum default 0, which is CivilRight.
    ''' </summary>
    Private m_SelectedIssueTypeCategory As IssueTypeCategory

    ''' <summary>
    ''' Reported-about choice flags, kept to at most one True by their setters. GetSearchCriteria
    ''' reads them in this order: Family, Vendor, WicStaff, Other, PolicyAndProcedure, Location.
    ''' </summary>
    Private m_IsReportedAboutFamily As Boolean
    Private m_IsReportedAboutVendor As Boolean
    Private m_IsReportedAboutWicStaff As Boolean
    Private m_IsReportedAboutOther As Boolean
    Private m_IsReportedAboutLocation As Boolean
    Private m_IsReportedAboutPolicyAndProcedure As Boolean
    ''' <summary>
    ''' Free text for the Other and policy choices. A non-empty value is sent as text in the
    ''' criteria; an empty one sends only the matching Is flag.
    ''' </summary>
    Private m_ReportedByOther As String
    Private m_ReportedAboutOther As String
    Private m_ReportedAboutPolicyAndProcedure As String

    ''' <summary>
    ''' One popup view model for each side and kind of party, so a pick on the reported-by side
    ''' never changes a reported-about field. The family and vendor popups are built with True on
    ''' the reported-by side and False on the reported-about side.
    ''' </summary>
    Private m_CustomerServiceReportedByFamilySearch As CustomerServiceFamilySearch = New CustomerServiceFamilySearch(True)
    Private m_CustomerServiceReportedByVendorSearch As CustomerServiceVendorSearch = New CustomerServiceVendorSearch(True)
    Private m_CustomerServiceReportedByWICStaffSearch As CustomerServiceAppUserSearch = New CustomerServiceAppUserSearch
    Private m_CustomerServiceReportedAboutFamilySearch As CustomerServiceFamilySearch = New CustomerServiceFamilySearch(False)
    Private m_CustomerServiceReportedAboutVendorSearch As CustomerServiceVendorSearch = New CustomerServiceVendorSearch(False)
    Private m_CustomerServiceReportedAboutWICStaffSearch As CustomerServiceAppUserSearch = New CustomerServiceAppUserSearch
    ''' <summary>
    ''' Text IDs as shown in the boxes. The setters run lookups and can reset them to Nothing. The
    ''' popup handlers write them on the field after doing their own lookup.
    ''' </summary>
    Private m_SelectedReportedByWICID As String 'ConfidentialData
    Private m_SelectedReportedByWICStaffUserName As String
    Private m_SelectedReportedByVendorID As String
    Private m_SelectedReportedAboutWICID As String
    Private m_SelectedReportedAboutVendorID As String
    Private m_SelectedReportedAboutWICStaffUserName As String

    ''' <summary>
    ''' Location flags for the reported-about side. They are read only when IsReportedAboutLocation
    ''' is True. If all three are False, the criteria send IsReportedAboutLocation alone.
    ''' </summary>
    Private m_IsLocationReportedAboutClinic As Boolean = False
    Private m_IsLocationReportedAboutLocalAgency As Boolean = False
    Private m_IsLocationReportedAboutStateWide As Boolean = False
    ''' <summary>
    ''' Selections that go with those flags. Each flag setter clears the selections of the other
    ''' levels.
    ''' </summary>
    Private m_SelectedReportedAboutStateAgency As StateAgencyVM
    Private m_SelectedReportedAboutLocalAgency As LocalAgencyVM
    Private m_SelectedReportedAboutClinic As ClinicVM
#End Region

#End Region

    ''' <summary>
    ''' Initialize reads AppUser.LoggedInUser and loads several lookups. Constructing this view
    ''' model therefore needs a logged-in user, and that loading finishes before the view binds.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' This search page is never read-only. The setter ignores the value passed and keeps the base
    ''' flag False.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = False
        End Set
    End Property
    ''' <summary>
    ''' Asked of SecurityManager on every read, not cached. It decides the preselection in the
    ''' location setters, the per-user list requests and the two location validation rules.
    ''' </summary>
    Public ReadOnly Property CanViewAllLocalAgencies As Boolean
        Get
            Return SecurityManager.HasAccess(SecurableItem.ViewAllLocalAgencies, True)
        End Get
    End Property
    ''' <summary>
    ''' The setter is private. Initialize attaches OnPageUpdated to the controller created with the
    ''' field, so a replaced controller would not have that handler.
    ''' </summary>
    Public Property PagingController As PagingFilteredDataGridController(Of CustomerServiceIssueSearchCriteria)
        Get
            Return m_PagingController
        End Get
        Private Set(ByVal value As PagingFilteredDataGridController(Of CustomerServiceIssueSearchCriteria))
            m_PagingController = value
        End Set
    End Property

    ''' <summary>
    ''' Written by GetRecordCount with the count for the current filter.
    ''' </summary>
    Public Property TotalRecordCount As Integer
        Get
            Return m_TotalRecordCount
        End Get
        Set(ByVal value As Integer)
            m_TotalRecordCount = value
            RaisePropertyChanged("TotalRecordCount")
        End Set
    End Property

    ''' <summary>
    ''' Raises a change but runs no validation. Text that is not a number is ignored at search time
    ''' rather than reported.
    ''' </summary>
    Public Property IssueID As String
        Get
            Return m_IssueID
        End Get
        Set(value As String)
            m_IssueID = value
            RaisePropertyChanged("IssueID")
        End Set
    End Property

    ''' <summary>
    ''' OnPageUpdated writes the backing field and raises this name itself, so page results do not
    ''' pass through this setter.
    ''' </summary>
    Public Property CustomerServiceIssueSearchResults As List(Of CustomerServiceIssueVM)
        Get
            Return m_CustomerServiceIssueSearchResults
        End Get
        Set(ByVal value As List(Of CustomerServiceIssueVM))
            m_CustomerServiceIssueSearchResults = value
            RaisePropertyChanged("CustomerServiceIssueSearchResults")
        End Set
    End Property

    ''' <summary>
    ''' OnClearAllFields clears this through the setter, so the cleared value is announced.
    ''' </summary>
    Public Property ResolutionDate As Date?
        Get
            Return m_ResolutionDate
        End Get
        Set(ByVal value As Date?)
            m_ResolutionDate = value
            RaisePropertyChanged("ResolutionDate")
        End Set
    End Property

    Public Property IssueCreationStartDate As Date?
        Get
            Return m_IssueCreationStartDate
        End Get
        Set(value As Date?)
            m_IssueCreationStartDate = value
            Validate("IssueCreationStartDate")
            ' Both dates of the pair are raised because Validate can place an error for either
            ' field under the start-date key.
            RaisePropertyChanged("IssueCreationStartDate", "IssueCreationEndDate")
        End Set
    End Property

    ''' <summary>
    ''' Example: if the start is one day after the new end date, Validate puts the ordering message
    ''' under IssueCreationStartDate. Raising both names lets the start field show that message.
    ''' </summary>
    Public Property IssueCreationEndDate As Date?
        Get
            Return m_IssueCreationEndDate
        End Get
        Set(value As Date?)
            m_IssueCreationEndDate = value
            Validate("IssueCreationEndDate")
            RaisePropertyChanged("IssueCreationStartDate", "IssueCreationEndDate")
        End Set
    End Property

    ''' <summary>
    ''' The incident pair follows the same rules and error keys as the creation pair.
    ''' </summary>
    Public Property IncidentStartDate As Date?
        Get
            Return m_IncidentStartDate
        End Get
        Set(value As Date?)
            m_IncidentStartDate = value
            Validate("IncidentStartDate")
            RaisePropertyChanged("IncidentStartDate", "IncidentEndDate")
        End Set
    End Property

    Public Property IncidentEndDate As Date?
        Get
            Return m_IncidentEndDate
        End Get
        Set(value As Date?)
            m_IncidentEndDate = value
            Validate("IncidentEndDate")
            RaisePropertyChanged("IncidentStartDate", "IncidentEndDate")
        End Set
    End Property

    ''' <summary>
    ''' The target resolution pair follows the same rules and error keys as the creation pair.
    ''' </summary>
    Public Property TargetResolutionStartDate As Date?
        Get
            Return m_TargetResolutionStartDate
        End Get
        Set(value As Date?)
            m_TargetResolutionStartDate = value
            Validate("TargetResolutionStartDate")
            RaisePropertyChanged("TargetResolutionStartDate", "TargetResolutionEndDate")
        End Set
    End Property

    Public Property TargetResolutionEndDate As Date?
        Get
            Return m_TargetResolutionEndDate
        End Get
        Set(value As Date?)
            m_TargetResolutionEndDate = value
            Validate("TargetResolutionEndDate")
            RaisePropertyChanged("TargetResolutionStartDate", "TargetResolutionEndDate")
        End Set
    End Property

    ''' <summary>
    ''' Replaced as a whole list. The setter raises the change so a bound list reads it again.
    ''' </summary>
    Public Property LocalAgenciesAssigned As List(Of LocalAgencyVM)
        Get
            Return m_LocalAgenciesAssigned
        End Get
        Set(ByVal value As List(Of LocalAgencyVM))
            m_LocalAgenciesAssigned = value
            RaisePropertyChanged("LocalAgenciesAssigned")
        End Set
    End Property

    Public Property IsLocationClinic As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(ByVal Value As Boolean)
            m_IsLocationClinic = Value
            ' Only setting True changes the other levels. Setting False just clears this flag, so
            ' all three levels can end up off.
            If m_IsLocationClinic Then
                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False
                m_SelectedStateAgency = Nothing
                m_SelectedLocalAgency = Nothing
                ' Users who cannot view all local agencies get the first of their clinics
                ' preselected. The ClinicsForUser read may itself select the clinic when there is
                ' only one.
                If Not CanViewAllLocalAgencies Then
                    m_SelectedClinic = ClinicsForUser.FirstOrDefault
                End If
                ' Errors from all three selections are cleared first, so a message left over from
                ' the level just left does not keep the summary showing.
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")

                ' Rechecks the clinic rule at once. A restricted user with no clinic to preselect
                ' sees the clinic error as soon as the clinic level is chosen.
                Validate("SelectedClinic")

            End If
            ' The other flags and selections were written on their fields, so every related name
            ' is raised here together, even when Value is False.
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth", "SelectedStateAgency", "SelectedLocalAgency", "SelectedClinic")
        End Set
    End Property
    Public Property IsLocationLocalAgency As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(ByVal Value As Boolean)
            m_IsLocationLocalAgency = Value
            If m_IsLocationLocalAgency Then
                ' Writing the fields directly keeps the clinic and state setters from running
                ' their own clearing and validation.
                m_IsLocationClinic = False
                m_IsLocationStateWide = False
                m_SelectedStateAgency = Nothing
                m_SelectedClinic = Nothing
                ' Restricted users get the first entry of LocalAgenciesForUser, or Nothing when it
                ' is empty. An empty selection then fails the SelectedLocalAgency check below.
                If Not CanViewAllLocalAgencies Then
                    m_SelectedLocalAgency = LocalAgenciesForUser.FirstOrDefault
                End If
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")

                Validate("SelectedLocalAgency")
            End If
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth", "SelectedStateAgency", "SelectedLocalAgency", "SelectedClinic")
        End Set
    End Property
    Public Property IsLocationStateWide As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(ByVal Value As Boolean)
            m_IsLocationStateWide = Value
            ' Choosing state-wide runs no validation and preselects nothing.
            If m_IsLocationStateWide Then
                ' Unlike the other two levels, choosing state-wide keeps the selected state agency
                ' and clears only the local agency and the clinic.
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False
                m_SelectedLocalAgency = Nothing
                m_SelectedClinic = Nothing
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")
            End If
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth", "SelectedStateAgency", "SelectedLocalAgency", "SelectedClinic")
        End Set
    End Property

    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            ' Loaded on first read when Initialize has not already filled it.
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllClinicWorkLocationForUser()
            End If
            Return m_AllStateAgenciesForUser
        End Get
    End Property
    Public ReadOnly Property LocalAgencies As List(Of LocalAgencyVM)
        Get
            ' All local agencies are loaded once and kept for the life of this view model.
            If m_AllLocalAgenciesForUser Is Nothing Then
                ' This property assumes that the AppUser.LoggedInUser is valid.
                Dim agencies As IList(Of LocalAgency) = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(True, Nothing)
                ' Each model agency is wrapped in a LocalAgencyVM in the order returned. An empty
                ' result gives an empty list, and that list stays cached.
                Me.m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(agencies)
            End If
            Return m_AllLocalAgenciesForUser
        End Get
    End Property
    Public ReadOnly Property LocalAgenciesForUser As List(Of LocalAgencyVM)
        Get
            If (m_LocalAgenciesForUser Is Nothing) Then
                ' Requested with the user's own ViewAllLocalAgencies right, so the request differs
                ' between restricted and unrestricted users.
                Dim agencies As IList(Of LocalAgency) = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(Me.CanViewAllLocalAgencies, True)
                Me.m_LocalAgenciesForUser = ConvertToLocalAgencyVM(agencies)
                ' Reading this list the first time auto-selects the agency when only one is
                ' available. This writes the field directly and raises no change notification.
                If Me.m_LocalAgenciesForUser.Count = 1 Then
                    Me.m_SelectedLocalAgency = Me.m_LocalAgenciesForUser(0)
                End If
            End If
            ' When there are several entries nothing is selected here. Callers choose one, as
            ' IsLocationLocalAgency and Initialize do with FirstOrDefault.
            Return Me.m_LocalAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property Clinics As List(Of ClinicVM)
        Get
            If m_AllClinicsForUser Is Nothing Then

                ' Requested with True as the first argument whatever the user's rights, and no
                ' clinic is auto-selected from this list.
                Dim clinicList As IList(Of Model.Clinic) = AppUser.LoggedInUser.GetVendorAvailableLocalClinics(True, Nothing)
                Me.m_AllClinicsForUser = ConvertToClinicVM(clinicList)
            End If
            Return Me.m_AllClinicsForUser
        End Get
    End Property

    Public ReadOnly Property ClinicsForUser As List(Of ClinicVM)
        Get
            If (Me.m_ClinicsForUser Is Nothing) Then
                ' Like LocalAgenciesForUser, the first argument is the user's ViewAllLocalAgencies
                ' right.
                Dim clinicList As IList(Of Model.Clinic) = AppUser.LoggedInUser.GetVendorAvailableLocalClinics(Me.CanViewAllLocalAgencies, True)
                Me.m_ClinicsForUser = ConvertToClinicVM(clinicList)
                ' Same single-item auto-selection as LocalAgenciesForUser, for clinics.
                If Me.m_ClinicsForUser.Count = 1 Then
                    Me.m_SelectedClinic = Me.m_ClinicsForUser(0)
                End If
            End If
            Return Me.m_ClinicsForUser
        End Get
    End Property
    ''' <summary>
    ''' No validation runs for the state agency. State-wide with no agency chosen is still a valid
    ''' search and sends IsAssignedToStateOffice.
    ''' </summary>
    Public Property SelectedStateAgency As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)
            m_SelectedStateAgency = value
            RaisePropertyChanged("SelectedStateAgency")
        End Set
    End Property
    ''' <summary>
    ''' The validation here applies the restricted-user rule. Clearing the agency while the
    ''' local-agency level is on shows the error immediately.
    ''' </summary>
    Public Property SelectedLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal Value As LocalAgencyVM)
            m_SelectedLocalAgency = Value
            Validate("SelectedLocalAgency")
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property
    ''' <summary>
    ''' Same immediate check as SelectedLocalAgency, using the clinic rule.
    ''' </summary>
    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal Value As ClinicVM)
            m_SelectedClinic = Value
            Validate("SelectedClinic")
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property
    Public Property IsCivilRightIssue As Boolean
        Get
            Return m_IsCivilRightIssue
        End Get
        Set(value As Boolean)
            m_IsCivilRightIssue = value
            RaisePropertyChanged("IsCivilRightIssue")
        End Set
    End Property

    Public Property SelectedLocalAgencyAssigned As LocalAgencyVM
        Get
            Return m_SelectedLocalAgencyAssigned
        End Get
        Set(ByVal value As LocalAgencyVM)
            m_SelectedLocalAgencyAssigned = value
            ' A change of agency raises ClinicsAssigned so the bound clinic list rereads. The
            ' collection itself is not touched here.
            RaisePropertyChanged("ClinicsAssigned")
            RaisePropertyChanged("SelectedLocalAgencyAssigned")
        End Set
    End Property
    Public Property ClinicsAssigned As ObservableCollection(Of ClinicVM)
        Get
            Return m_ClinicsAssigned
        End Get
        Set(ByVal Value As ObservableCollection(Of ClinicVM))
            m_ClinicsAssigned = Value
            RaisePropertyChanged("ClinicsAssigned")
        End Set
    End Property
    Public Property SelectedClinicAssigned As ClinicVM
        Get
            Return m_SelectedClinicAssigned
        End Get
        Set(ByVal Value As ClinicVM)
            m_SelectedClinicAssigned = Value
            RaisePropertyChanged("SelectedClinicAssigned")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change notification. Initialize fills the backing field once, before
    ''' any binding reads it.
    ''' </summary>
    Public Property CustomerServiceIssueStatuses As IList(Of Lookup.CustomerServiceIssueStatus)
        Get
            Return m_CustomerServiceIssueStatuses
        End Get
        Set(ByVal value As IList(Of Lookup.CustomerServiceIssueStatus))
            m_CustomerServiceIssueStatuses = value
        End Set
    End Property

    ''' <summary>
    ''' The chosen status's ID becomes IssueStatusID. Nothing means no status filter.
    ''' </summary>
    Public Property SelectedCustomerServiceIssueStatus As Lookup.CustomerServiceIssueStatus
        Get
            Return m_SelectedCustomerServiceIssueStatus
        End Get
        Set(ByVal value As Lookup.CustomerServiceIssueStatus)
            m_SelectedCustomerServiceIssueStatus = value
            RaisePropertyChanged("SelectedCustomerServiceIssueStatus")
        End Set
    End Property

    ''' <summary>
    ''' Example: after IsReportedAboutVendor the category is 3, so the Else branch keeps types whose
    ''' category is 3 or 0. Zero is the value CivilRight has in the enum at the end of this class.
    ''' </summary>
    Public Property CustomerServiceIssueTypes As IList(Of Lookup.CustomerServiceIssueType)
        Get
            ' The issue type list depends on the category set by the reported-about choice, and it
            ' is recomputed on every read. NotSelected and CivilRight return the full list.
            If m_SelectedIssueTypeCategory = IssueTypeCategory.NotSelected Or m_SelectedIssueTypeCategory = IssueTypeCategory.CivilRight Then
                Return m_CustomerServiceIssueTypes
            Else
                ' For other categories, this keeps types of that category plus types whose
                ' category is 0.
                Return m_CustomerServiceIssueTypes.Where(Function(_o) _o.IssueTypeCategory = m_SelectedIssueTypeCategory Or _o.IssueTypeCategory = 0).ToList
            End If
        End Get
        Set(ByVal value As IList(Of Lookup.CustomerServiceIssueType))
            ' No notification is raised here either. A filtered read builds a new list from this
            ' field each time.
            m_CustomerServiceIssueTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Its ID becomes IssueTypeID in the criteria. A type chosen under one category stays selected
    ''' if the category later changes.
    ''' </summary>
    Public Property SelectedCustomerServiceIssueType As Lookup.CustomerServiceIssueType
        Get
            Return m_SelectedCustomerServiceIssueType
        End Get
        Set(ByVal value As Lookup.CustomerServiceIssueType)
            m_SelectedCustomerServiceIssueType = value
            RaisePropertyChanged("SelectedCustomerServiceIssueType")
        End Set
    End Property

    ''' <summary>
    ''' Filled once by Initialize; the setter raises no notification.
    ''' </summary>
    Public Property AssignedToRoles As IList(Of AppRole)
        Get
            Return m_AssignedToRoles
        End Get
        Set(ByVal value As IList(Of AppRole))
            m_AssignedToRoles = value
        End Set
    End Property

    ''' <summary>
    ''' Its ID becomes AssignedToRoleID. OnClearAllFields clears it both on the field and through
    ''' this setter.
    ''' </summary>
    Public Property SelectedAssignedToRole As AppRole
        Get
            Return m_SelectedAssignedToRole
        End Get
        Set(ByVal value As AppRole)
            m_SelectedAssignedToRole = value
            RaisePropertyChanged("SelectedAssignedToRole")
        End Set
    End Property

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the cache each time it is called. StateAgencies calls it only when the cache is
    ''' Nothing, and Initialize when the cache is Nothing or empty.
    ''' </summary>
    Private Sub GetAllClinicWorkLocationForUser()
        ' This method assumes that the AppUser.LoggedInUser is valid.
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
    End Sub

    ''' <summary>
    ''' Wraps each model agency in a new view model and keeps the order. Passing Nothing as the
    ''' argument makes the For Each throw.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim stateAgencyVMs As New List(Of StateAgencyVM)
        For Each agency In StateAgencies
            Dim agencyVM As New StateAgencyVM
            agencyVM.StateAgency = agency
            stateAgencyVMs.Add(agencyVM)
        Next
        Return stateAgencyVMs
    End Function

    ''' <summary>
    ''' Same wrapping as ConvertToStateAgencyVM, for local agencies.
    ''' </summary>
    Private Function ConvertToLocalAgencyVM(LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim localAgencyVMs As New List(Of LocalAgencyVM)
        For Each agency In LocalAgencies
            Dim agencyVM As New LocalAgencyVM
            agencyVM.LocalAgency = agency
            localAgencyVMs.Add(agencyVM)
        Next
        Return localAgencyVMs
    End Function

    ''' <summary>
    ''' Same wrapping as ConvertToStateAgencyVM, for clinics.
    ''' </summary>
    Private Function ConvertToClinicVM(Clinics As IList(Of Model.Clinic)) As List(Of ClinicVM)
        Dim clinicVMs As New List(Of ClinicVM)
        For Each item In Clinics
            Dim itemVM As New ClinicVM
            itemVM.Clinic = item
            clinicVMs.Add(itemVM)
        Next
        Return clinicVMs
    End Function

    Public Property IsSearchResultsVisible As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property

#Region "ReportedBy"
    ''' <summary>
    ''' A bound label. The view may use this setter, but the choice setters write the field
    ''' directly.
    ''' </summary>
    Public Property ReportedBySearchName As String
        Get
            Return Me.m_ReportedBySearchName
        End Get
        Set(value As String)
            Me.m_ReportedBySearchName = value
            RaisePropertyChanged("ReportedBySearchName")
        End Set
    End Property

    Public Property ReportedAboutSearchName As String
        Get
            Return Me.m_ReportedAboutSearchName
        End Get
        Set(value As String)
            Me.m_ReportedAboutSearchName = value
            RaisePropertyChanged("ReportedAboutSearchName")
        End Set
    End Property

    Public Property IsReportedByFamily As Boolean
        Get
            Return Me.m_IsReportedByFamily
        End Get
        Set(value As Boolean)
            ' Only True acts; False is ignored. The reporter choices are cleared only by
            ' OnClearAllFields. Each choice turns the other four off.
            If value Then
                ' The label is written before the flags. The nameless RaisePropertyChanged call at
                ' the end is the only notification this setter makes.
                Me.m_ReportedBySearchName = "Search Family"
                Me.m_IsReportedByFamily = True
                Me.m_IsReportedByVendor = False
                Me.m_IsReportedByWicStaff = False
                Me.m_IsReportedByOther = False
                Me.m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as IsReportedByFamily with the vendor label; False is ignored here too.
    ''' </summary>
    Public Property IsReportedByVendor As Boolean
        Get
            Return Me.m_IsReportedByVendor
        End Get
        Set(value As Boolean)
            If value Then
                Me.m_ReportedBySearchName = "Search Vendor"
                Me.m_IsReportedByFamily = False
                Me.m_IsReportedByVendor = True
                Me.m_IsReportedByWicStaff = False
                Me.m_IsReportedByOther = False
                Me.m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same pattern with the WIC Staff label.
    ''' </summary>
    Public Property IsReportedByWicStaff As Boolean
        Get
            Return Me.m_IsReportedByWicStaff
        End Get
        Set(value As Boolean)
            If value Then
                Me.m_ReportedBySearchName = "Search WIC Staff"
                Me.m_IsReportedByFamily = False
                Me.m_IsReportedByVendor = False
                Me.m_IsReportedByWicStaff = True
                Me.m_IsReportedByOther = False
                Me.m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Anonymous and Other leave ReportedBySearchName unchanged, so the label keeps the text from
    ''' the last choice that set it.
    ''' </summary>
    Public Property IsReportedByAnonymous As Boolean
        Get
            Return Me.m_IsReportedByAnonymous
        End Get
        Set(value As Boolean)
            If value Then
                Me.m_IsReportedByFamily = False
                Me.m_IsReportedByVendor = False
                Me.m_IsReportedByWicStaff = False
                Me.m_IsReportedByOther = False
                Me.m_IsReportedByAnonymous = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedByOther As Boolean
        Get
            Return Me.m_IsReportedByOther
        End Get
        Set(value As Boolean)
            If value Then
                Me.m_IsReportedByFamily = False
                Me.m_IsReportedByVendor = False
                Me.m_IsReportedByWicStaff = False
                Me.m_IsReportedByOther = True
                Me.m_IsReportedByAnonymous = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedAboutFamily As Boolean
        Get
            Return Me.m_IsReportedAboutFamily
        End Get
        Set(value As Boolean)
            ' Besides the exclusive choice, this sets the category that filters
            ' CustomerServiceIssueTypes.
            If value Then
                Me.m_ReportedAboutSearchName = "Search Family"
                ' Family sets category 1, so CustomerServiceIssueTypes keeps types of category 1
                ' or 0.
                Me.m_SelectedIssueTypeCategory = IssueTypeCategory.Family
                Me.m_IsReportedAboutFamily = True
                Me.m_IsReportedAboutVendor = False
                Me.m_IsReportedAboutWicStaff = False
                Me.m_IsReportedAboutOther = False
                Me.m_IsReportedAboutLocation = False
                Me.m_IsReportedAboutPolicyAndProcedure = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedAboutVendor As Boolean
        Get
            Return Me.m_IsReportedAboutVendor
        End Get
        Set(value As Boolean)
            If value Then
                Me.m_ReportedAboutSearchName = "Search Vendor"
                ' Vendor sets category 3.
                Me.m_SelectedIssueTypeCategory = IssueTypeCategory.Vendor
                Me.m_IsReportedAboutFamily = False
                Me.m_IsReportedAboutVendor = True
                Me.m_IsReportedAboutWicStaff = False
                Me.m_IsReportedAboutOther = False
                Me.m_IsReportedAboutLocation = False
                Me.m_IsReportedAboutPolicyAndProcedure = False
                RaisePropertyChanged()
            End If
        End Set
    End Property


    Public Property IsReportedAboutWicStaff As Boolean
        Get
            Return Me.m_IsReportedAboutWicStaff
        End Get
        Set(value As Boolean)
            If value Then
                Me.m_ReportedAboutSearchName = "Search WIC Staff"
                ' WIC Staff sets category 2.
                Me.m_SelectedIssueTypeCategory = IssueTypeCategory.WICStaff
                Me.m_IsReportedAboutFamily = False
                Me.m_IsReportedAboutVendor = False
                Me.m_IsReportedAboutWicStaff = True
                Me.m_IsReportedAboutOther = False
                Me.m_IsReportedAboutLocation = False
                Me.m_IsReportedAboutPolicyAndProcedure = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedAboutOther As Boolean
        Get
            Return Me.m_IsReportedAboutOther
        End Get
        Set(value As Boolean)
            If value Then
                ' Other sets category 5. Like Location and PolicyAndProcedure, it leaves
                ' ReportedAboutSearchName as it was.
                Me.m_SelectedIssueTypeCategory = IssueTypeCategory.Other
                Me.m_IsReportedAboutFamily = False
                Me.m_IsReportedAboutVendor = False
                Me.m_IsReportedAboutWicStaff = False
                Me.m_IsReportedAboutOther = True
                Me.m_IsReportedAboutLocation = False
                Me.m_IsReportedAboutPolicyAndProcedure = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedAboutLocation As Boolean
        Get
            Return Me.m_IsReportedAboutLocation
        End Get
        Set(value As Boolean)
            If value Then
                ' Location sets category 6. The level searched comes from the
                ' IsLocationReportedAbout flags.
                Me.m_SelectedIssueTypeCategory = IssueTypeCategory.Location
                Me.m_IsReportedAboutFamily = False
                Me.m_IsReportedAboutVendor = False
                Me.m_IsReportedAboutWicStaff = False
                Me.m_IsReportedAboutOther = False
                Me.m_IsReportedAboutLocation = True
                Me.m_IsReportedAboutPolicyAndProcedure = False
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property IsReportedAboutPolicyAndProcedure As Boolean
        Get
            Return Me.m_IsReportedAboutPolicyAndProcedure
        End Get
        Set(value As Boolean)
            If value Then
                ' PolicyAndProcedure sets category 4. Its text is sent as
                ' ReportedAboutPolicyAndProcedure when it is not empty.
                Me.m_SelectedIssueTypeCategory = IssueTypeCategory.PolicyAndProcedure
                Me.m_IsReportedAboutFamily = False
                Me.m_IsReportedAboutVendor = False
                Me.m_IsReportedAboutWicStaff = False
                Me.m_IsReportedAboutOther = False
                Me.m_IsReportedAboutLocation = False
                Me.m_IsReportedAboutPolicyAndProcedure = True
                RaisePropertyChanged()
            End If
        End Set
    End Property

    Public Property ReportedByOther As String
        Get
            Return Me.m_ReportedByOther
        End Get
        Set(value As String)
            ' Setting this clears its error but raises no change notification.
            ClearValidationErrors("ReportedByOther")
            Me.m_ReportedByOther = value
        End Set
    End Property

    ''' <summary>
    ''' As with ReportedByOther, no notification is raised. The text is read only when
    ''' GetSearchCriteria runs.
    ''' </summary>
    Public Property ReportedAboutOther As String
        Get
            Return Me.m_ReportedAboutOther
        End Get
        Set(value As String)
            ClearValidationErrors("ReportedAboutOther")
            Me.m_ReportedAboutOther = value
        End Set
    End Property
    ''' <summary>
    ''' Same clear-then-store pattern, for the policy and procedure text.
    ''' </summary>
    Public Property ReportedAboutPolicyAndProcedure As String
        Get
            Return Me.m_ReportedAboutPolicyAndProcedure
        End Get
        Set(value As String)
            ClearValidationErrors("ReportedAboutPolicyAndProcedure")
            Me.m_ReportedAboutPolicyAndProcedure = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing a popup instance through these setters would leave Initialize's handlers on the
    ''' old instance, so picks from the new one would not reach this page.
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

    Public Property SelectedReportedByWICID As String
        Get
            Return Me.m_SelectedReportedByWICID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedByWICID")
            Me.m_SelectedReportedByWICID = value
            ' A typed WIC ID is looked up only while Family is the reporter choice, and only when
            ' it is not blank. If no family is held after that, a message is shown and the ID is
            ' cleared.
            If Me.m_IsReportedByFamily Then
                ' A blank ID skips the lookup. A family found earlier is then kept, but
                ' GetSearchCriteria ignores it while the ID is blank.
                If Len(Trim(Me.m_SelectedReportedByWICID)) > 0 Then
                    ' The lookup gets the value as typed; the trim above only decides whether the
                    ' text is blank. Example: " 123 " passes the blank test and is looked up with
                    ' its spaces.
                    Me.m_SelectedReportedByFamily = Family.GetFamily(Me.m_SelectedReportedByWICID)
                End If
                If Me.m_SelectedReportedByFamily Is Nothing Then
                    ' The message quotes the ID that failed. For a blank ID with no family held,
                    ' it quotes the blank value.
                    Dim errMsg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidFamilyID, Me.m_SelectedReportedByWICID)
                    Me.ShowMessageBox(errMsg, "Invaild Family ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    ' The cleared ID is raised below so the text box empties.
                    Me.m_SelectedReportedByWICID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedByWICID")
        End Set
    End Property

    Public Property SelectedReportedByVendorID As String
        Get
            Return Me.m_SelectedReportedByVendorID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedByVendorID")
            Me.m_SelectedReportedByVendorID = value
            ' With any other reporter choice the ID is only stored, with no lookup and no message.
            If Me.m_IsReportedByVendor Then
                If Len(Trim(Me.m_SelectedReportedByVendorID)) > 0 Then
                    ' A typed ID is looked up as entered through
                    ' CustomerServiceIssue.GetVendorOnlyByWicID. A popup pick instead drops a
                    ' character and uses Vendor.GetVendorByWicID.
                    Me.m_SelectedReportedByVendor = CustomerServiceIssue.GetVendorOnlyByWicID(Me.m_SelectedReportedByVendorID)
                End If
                If Me.m_SelectedReportedByVendor Is Nothing Then
                    Dim errMsg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidVendorID, Me.m_SelectedReportedByVendorID)
                    Me.ShowMessageBox(errMsg, "Invaild Vendor ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    Me.m_SelectedReportedByVendorID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedByVendorID")
        End Set
    End Property

    Public Property SelectedReportedByWICStaffUserName As String
        Get
            Return Me.m_SelectedReportedByWICStaffUserName
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedByWICStaffUserName")
            Me.m_SelectedReportedByWICStaffUserName = value
            If Me.m_IsReportedByWicStaff Then
                If Len(Trim(Me.m_SelectedReportedByWICStaffUserName)) > 0 Then
                    ' A found user is wrapped in a new AppUserVM. A miss stores Nothing, which
                    ' leads to the message below.
                    Dim user As AppUser
                    user = AppUser.GetUserByUserName(Me.m_SelectedReportedByWICStaffUserName)
                    If Not user Is Nothing Then
                        Me.m_SelectedReportedByWICStaff = New AppUserVM(user)
                    Else
                        Me.m_SelectedReportedByWICStaff = Nothing
                    End If
                End If
                If Me.m_SelectedReportedByWICStaff Is Nothing Then
                    Dim errMsg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidWICStaffUserID, Me.m_SelectedReportedByWICStaffUserName)
                    Me.ShowMessageBox(errMsg, "Invaild WIC Staff User ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    Me.m_SelectedReportedByWICStaffUserName = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedByWICStaffUserName")
        End Set
    End Property

    Public Property SelectedReportedAboutWICID As String
        Get
            Return Me.m_SelectedReportedAboutWICID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedAboutWICID")
            Me.m_SelectedReportedAboutWICID = value
            ' Same lookup and message flow as SelectedReportedByWICID, gated on the reported-about
            ' Family choice.
            If Me.m_IsReportedAboutFamily Then
                If Len(Trim(Me.m_SelectedReportedAboutWICID)) > 0 Then
                    Me.m_SelectedReportedAboutFamily = Family.GetFamily(Me.m_SelectedReportedAboutWICID)
                End If
                If Me.m_SelectedReportedAboutFamily Is Nothing Then
                    Dim errMsg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidFamilyID, Me.m_SelectedReportedAboutWICID)
                    Me.ShowMessageBox(errMsg, "Invaild Family ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    Me.m_SelectedReportedAboutWICID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedAboutWICID")
        End Set
    End Property

    Public Property SelectedReportedAboutVendorID As String
        Get
            Return Me.m_SelectedReportedAboutVendorID
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedAboutVendorID")
            Me.m_SelectedReportedAboutVendorID = value
            ' Same vendor lookup as the reported-by side, gated on the reported-about Vendor
            ' choice.
            If Me.m_IsReportedAboutVendor Then
                If Len(Trim(Me.m_SelectedReportedAboutVendorID)) > 0 Then
                    Me.m_SelectedReportedAboutVendor = CustomerServiceIssue.GetVendorOnlyByWicID(Me.m_SelectedReportedAboutVendorID)
                End If
                If Me.m_SelectedReportedAboutVendor Is Nothing Then
                    Dim errMsg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidVendorID, Me.m_SelectedReportedAboutVendorID)
                    Me.ShowMessageBox(errMsg, "Invaild Vendor ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    Me.m_SelectedReportedAboutVendorID = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedAboutVendorID")
        End Set
    End Property

    Public Property SelectedReportedAboutWICStaffUserName As String
        Get
            Return Me.m_SelectedReportedAboutWICStaffUserName
        End Get
        Set(value As String)
            ClearValidationErrors("SelectedReportedAboutWICStaffUserName")
            Me.m_SelectedReportedAboutWICStaffUserName = value
            ' Same staff lookup as the reported-by side, gated on the reported-about WIC Staff
            ' choice.
            If Me.m_IsReportedAboutWicStaff Then
                If Len(Trim(Me.m_SelectedReportedAboutWICStaffUserName)) > 0 Then
                    Dim user As AppUser
                    user = AppUser.GetUserByUserName(Me.m_SelectedReportedAboutWICStaffUserName)
                    If Not user Is Nothing Then
                        Me.m_SelectedReportedAboutWICStaff = New AppUserVM(user)
                    Else
                        Me.m_SelectedReportedAboutWICStaff = Nothing
                    End If
                End If
                If Me.m_SelectedReportedAboutWICStaff Is Nothing Then
                    Dim errMsg As String = String.Format(StringTable.CustomerServiceIssue.ValidationErrorMessages.InvalidWICStaffUserID, Me.m_SelectedReportedAboutWICStaffUserName)
                    Me.ShowMessageBox(errMsg, "Invaild WIC Staff User ID", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                    Me.m_SelectedReportedAboutWICStaffUserName = Nothing
                End If
            End If
            RaisePropertyChanged("SelectedReportedAboutWICStaffUserName")
        End Set
    End Property


    Public Property IsLocationReportedAboutClinic As Boolean
        Get
            Return Me.m_IsLocationReportedAboutClinic
        End Get
        Set(value As Boolean)
            ' These flags follow the same one-at-a-time rule as the assigned location. They raise
            ' only the three flag names, not the cleared selections, and run no validation.
            Me.m_IsLocationReportedAboutClinic = value
            If m_IsLocationReportedAboutClinic Then
                Me.m_IsLocationReportedAboutLocalAgency = False
                Me.m_IsLocationReportedAboutStateWide = False
                Me.m_SelectedReportedAboutStateAgency = Nothing
                Me.m_SelectedReportedAboutLocalAgency = Nothing
                clearvalidationerrors("SelectedReportedAboutClinic")
                clearvalidationerrors("SelectedReportedAboutLocalAgency")
                clearvalidationerrors("SelectedReportedAboutStateAgency")
            End If
            RaisePropertyChanged("IsLocationReportedAboutClinic", "IsLocationReportedAboutLocalAgency", "IsLocationReportedAboutStateWide")
        End Set
    End Property

    Public Property IsLocationReportedAboutLocalAgency As Boolean
        Get
            Return Me.m_IsLocationReportedAboutLocalAgency
        End Get
        Set(value As Boolean)
            Me.m_IsLocationReportedAboutLocalAgency = value
            ' Choosing local agency clears the clinic and state errors and leaves the local
            ' agency's own errors in place.
            If m_IsLocationReportedAboutLocalAgency Then
                Me.m_IsLocationReportedAboutClinic = False
                Me.m_IsLocationReportedAboutStateWide = False
                Me.m_SelectedReportedAboutStateAgency = Nothing
                Me.m_SelectedReportedAboutClinic = Nothing
                clearvalidationerrors("SelectedReportedAboutClinic")
                clearvalidationerrors("SelectedReportedAboutStateAgency")
            End If
            RaisePropertyChanged("IsLocationReportedAboutClinic", "IsLocationReportedAboutLocalAgency", "IsLocationReportedAboutStateWide")
        End Set
    End Property

    Public Property IsLocationReportedAboutStateWide As Boolean
        Get
            Return Me.m_IsLocationReportedAboutStateWide
        End Get
        Set(value As Boolean)
            Me.m_IsLocationReportedAboutStateWide = value
            ' State-wide keeps its own state agency selection and clears the other two.
            If m_IsLocationReportedAboutStateWide Then
                Me.m_IsLocationReportedAboutClinic = False
                Me.m_IsLocationReportedAboutLocalAgency = False
                Me.m_SelectedReportedAboutLocalAgency = Nothing
                Me.m_SelectedReportedAboutClinic = Nothing
                clearvalidationerrors("SelectedReportedAboutClinic")
                clearvalidationerrors("SelectedReportedAboutLocalAgency")
            End If
            RaisePropertyChanged("IsLocationReportedAboutClinic", "IsLocationReportedAboutLocalAgency", "IsLocationReportedAboutStateWide")
        End Set
    End Property

    ''' <summary>
    ''' Selection setters for the reported-about location. No validation runs, so an empty selection
    ''' is sent as the matching Is flag.
    ''' </summary>
    Public Property SelectedReportedAboutStateAgency As StateAgencyVM
        Get
            Return m_SelectedReportedAboutStateAgency
        End Get
        Set(ByVal value As StateAgencyVM)
            m_SelectedReportedAboutStateAgency = value
            RaisePropertyChanged("SelectedReportedAboutStateAgency")
        End Set
    End Property

    Public Property SelectedReportedAboutLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedReportedAboutLocalAgency
        End Get
        Set(ByVal value As LocalAgencyVM)
            m_SelectedReportedAboutLocalAgency = value
            RaisePropertyChanged("SelectedReportedAboutLocalAgency")
        End Set
    End Property

    Public Property SelectedReportedAboutClinic As ClinicVM
        Get
            Return m_SelectedReportedAboutClinic
        End Get
        Set(ByVal Value As ClinicVM)
            m_SelectedReportedAboutClinic = Value
            RaisePropertyChanged("SelectedReportedAboutClinic")
        End Set
    End Property

#End Region


    Private Sub Initialize()
        ' Starts with the issue type list unfiltered; OnClearAllFields comes back to this value.
        m_SelectedIssueTypeCategory = IssueTypeCategory.NotSelected
        m_CustomerServiceIssueStatuses = ConfigurationVM.CustomerServiceIssueStatuses
        m_CustomerServiceIssueTypes = ConfigurationVM.CustomerServiceIssueTypes
        ' AppUser.LoggedInUser must be set here; its ID decides the roles offered in the
        ' assigned-to list.
        m_AssignedToRoles = AppUser.GetAppUserRolesForUser(AppUser.LoggedInUser.ID)

        ' Fills the state agencies up front so StateAgencies has data before the view binds.
        If m_AllStateAgenciesForUser Is Nothing OrElse m_AllStateAgenciesForUser.Count = 0 _
            Then GetAllClinicWorkLocationForUser()
        ' Loaded once per view model from CustomerServiceIssue and kept in fields.
        m_AllLocalAgencies = CustomerServiceIssue.GetLocalAgencies
        m_AllClinics = CustomerServiceIssue.GetAllClinics
        m_AllRoles = CustomerServiceIssue.GetAppRoles

        ' Users without ViewAllLocalAgencies start with the local-agency level on and the first
        ' agency chosen. This matches the rule checked under SelectedLocalAgency.
        If Not Me.CanViewAllLocalAgencies Then
            ' Written on the fields, so no validation, error clearing or notification runs while
            ' the view model is being built.
            m_IsLocationLocalAgency = True
            ' Reading LocalAgenciesForUser here fills that cache. With a single agency the read
            ' has already selected it, and FirstOrDefault returns the same entry.
            m_SelectedLocalAgency = Me.LocalAgenciesForUser.FirstOrDefault
        End If

        ' Picks from the search popups are written straight into the selection fields. Only the
        ' family searches handle Cancel here.
        AddHandler m_CustomerServiceReportedByFamilySearch.SelectedParticipant, AddressOf OnReportedByFamilySearchResultSelected
        AddHandler m_CustomerServiceReportedByFamilySearch.OnCanceledClicked, AddressOf OnReportedByFamilySearchCancelled
        AddHandler m_CustomerServiceReportedByVendorSearch.SelectedVendor, AddressOf OnReportedByVendorSearchResultSelected
        AddHandler m_CustomerServiceReportedByWICStaffSearch.SelectedAppUser, AddressOf OnReportedByWICSearchResultSelected
        AddHandler m_CustomerServiceReportedAboutFamilySearch.SelectedParticipant, AddressOf OnReportedAboutFamilySearchResultSelected
        AddHandler m_CustomerServiceReportedAboutFamilySearch.OnCanceledClicked, AddressOf OnReportedAboutFamilySearchCancelled
        AddHandler m_CustomerServiceReportedAboutVendorSearch.SelectedVendor, AddressOf OnReportedAboutVendorSearchResultSelected
        AddHandler m_CustomerServiceReportedAboutWICStaffSearch.SelectedAppUser, AddressOf OnReportedAboutWICSearchResultSelected

        ' OnPageUpdated receives each page the controller fetches through GetPage. The handler has
        ' to be attached before the first UpdatePage call.
        AddHandler PagingController.PageUpdated, AddressOf OnPageUpdated
        ' Each page holds 30 rows.
        PagingController.PageSize = 30
        ' Gives the controller a filter before the first search. ExecuteSearch rebuilds it from
        ' the fields.
        PagingController.Filter = GetSearchCriteria()

        ' To display the Help page for this page, the HelpLink member of the page's view model should be set
        ' to the key associated with page.
        HelpLink = Help.Maintain_Customer_Service_Issues
    End Sub

    ''' <summary>
    ''' Turns one page of model issues into row view models for the grid. The page must be a List(Of
    ''' CustomerServiceIssue) or Nothing; CType throws on any other type.
    ''' </summary>
    Private Sub OnPageUpdated(page As System.Collections.IEnumerable)
        'This method is executed on the main (UI) thread
        Dim customerServiceIssues As List(Of CustomerServiceIssue) = CType(page, List(Of CustomerServiceIssue))
        ' A null or empty page sets the results to Nothing and posts the no-results status. The
        ' results area is still made visible below.
        If customerServiceIssues IsNot Nothing AndAlso customerServiceIssues.Count > 0 Then

            ' A fresh list for each page, so rows from the previous page are never mixed in.
            m_CustomerServiceIssueSearchResults = New List(Of CustomerServiceIssueVM)

            For Each issue In customerServiceIssues
                Dim issueVM As New CustomerServiceIssueVM
                With issueVM
                    ' ID and IssueID both carry the issue's ID.
                    .ID = issue.ID
                    .IssueID = issue.ID
                    .CustomerServieIssueRelatedID = issue.CustomerServieIssueRelatedID
                    .IsCivilRightIssue = issue.IsCivilRightsIssue
                    ' Uses the user already loaded on the issue when there is one, and fetches by
                    ' CreatedByAppUserID only otherwise. CreatedBy stays unset when no person is
                    ' found.
                    Dim AppUserRes As AppUser = If(issue.CreatedByAppUser, Model.ComplianceBuy.GetPersonByID(issue.CreatedByAppUserID))
                    ' A name is filled in only when both the user and its Person are present.
                    If AppUserRes IsNot Nothing AndAlso AppUserRes.Person IsNot Nothing Then
                        .CreatedBy = AppUserRes.Person.FullName
                    End If
                    ' The Yes and No text columns are derived from the Booleans, which are also
                    ' kept on the row.
                    If issue.IsCivilRightsIssue = True Then
                        .CivilRightIndicator = "Yes"
                    Else
                        .CivilRightIndicator = "No"
                    End If

                    ' Both dates are formatted with ToShortDateString in the current culture, so
                    ' the row holds text rather than dates.
                    .IssueCreationDate = issue.IssueCreatedDate.ToShortDateString
                    .IncidentDate = issue.IncidentDate.ToShortDateString
                    ' Left unset when the issue has no target resolution date.
                    If issue.TargetResolutionDate IsNot Nothing Then
                        ' This date uses ToString rather than ToShortDateString, so its text
                        ' follows the value's general format instead of the short date used above.
                        .TargetResolutionDate = issue.TargetResolutionDate.ToString
                    End If
                    ' The raw type and status IDs are kept on the row next to the names looked up
                    ' below.
                    .IssueTypeID = issue.lkCustomerServiceIssueTypeID
                    ' SingleOrDefault throws if two configured types share this ID. No match
                    ' leaves the type name unset.
                    Dim IssueType = ConfigurationVM.CustomerServiceIssueTypes.Where(Function(_1) _1.ID = issue.lkCustomerServiceIssueTypeID).SingleOrDefault
                    If IssueType IsNot Nothing Then
                        .IssueType = IssueType.Name
                    End If
                    .IssueStatusID = issue.ctCustomerServiceIssueStatusID
                    ' Status names resolve the same way. A missing status leaves Status unset.
                    Dim IssueStatus = ConfigurationVM.CustomerServiceIssueStatuses.Where(Function(_1) _1.ID = issue.ctCustomerServiceIssueStatusID).SingleOrDefault
                    If IssueStatus IsNot Nothing Then
                        .Status = IssueStatus.Name
                    End If
                    .IsConfidential = issue.IsConfidential
                    ' Confidentiality follows the same Yes and No pattern as the civil-rights
                    ' column.
                    If issue.IsConfidential = True Then
                        .Confidentiality = "Yes"
                    Else
                        .Confidentiality = "No"
                    End If

                    ' Copied only when the issue has an assignment.
                    If issue.CustomerServiceIssueAssignmentID IsNot Nothing Then
                        .IssueAssignmentID = issue.CustomerServiceIssueAssignmentID
                    End If

                    .CreateCaseFile = issue.CreateCaseFile
                    .Description = issue.Description
                    .CurrentlyAssignedTo = issue.IssueAssignedTo
                    ' IsAssociatedWithInvestigation is set in both branches and is True exactly
                    ' when an investigation ID is present.
                    If issue.InvestigationID IsNot Nothing Then
                        .InvestigationID = issue.InvestigationID
                        .IsAssociatedWithInvestigation = True
                    Else
                        .IsAssociatedWithInvestigation = False
                    End If
                    ' With no complainer the row counts as anonymous. Otherwise the first identity
                    ' present wins, in this order: family, vendor, staff user, other text. Later
                    ' ones are ignored. If none is present, only ComplainerID is filled.
                    If issue.CustomerServiceIssueComplainer IsNot Nothing Then
                        Dim ReportBy = issue.CustomerServiceIssueComplainer
                        If ReportBy IsNot Nothing Then
                            .ComplainerID = ReportBy.ID
                            If ReportBy.FamilyID IsNot Nothing Then

                                ' Every branch copies the same IssueReportedBy text. The branches
                                ' differ only in which ID or text field they fill.
                                .IssueReportedBy = issue.IssueReportedBy
                                .IssueReportedByFamilyID = ReportBy.FamilyID
                            ElseIf ReportBy.VendorID IsNot Nothing Then
                                .IssueReportedBy = issue.IssueReportedBy
                                .IssueReportedByVendorID = ReportBy.VendorID
                            ElseIf ReportBy.AppUserID IsNot Nothing Then
                                .IssueReportedBy = issue.IssueReportedBy
                                .IssueReportedByWICStaffID = ReportBy.AppUserID
                            ElseIf Not String.IsNullOrEmpty(ReportBy.Other) Then
                                .IssueReportedBy = issue.IssueReportedBy
                                .IssueReportedByOther = ReportBy.Other
                            End If
                        End If
                    Else
                        .IssueReportedBy = issue.IssueReportedBy
                        .IssueReportedByAnonymous = True
                    End If
                    ' With no complainee no reported-about fields are set; there is no anonymous
                    ' case on this side. Otherwise the first present wins, in this order: family,
                    ' vendor, staff user, other, policy and procedure, state, local agency,
                    ' clinic.
                    If issue.CustomerServiceIssueComplainee IsNot Nothing Then
                        Dim ReportAbout = issue.CustomerServiceIssueComplainee
                        If ReportAbout IsNot Nothing Then
                            ' ComplainteeID is kept on the same terms as ComplainerID above, even
                            ' if no branch below matches.
                            .ComplainteeID = ReportAbout.ID
                            If ReportAbout.FamilyID IsNot Nothing Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutFamilyID = ReportAbout.FamilyID
                            ElseIf ReportAbout.VendorID IsNot Nothing Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutVendorID = ReportAbout.VendorID
                            ElseIf ReportAbout.AppUserID IsNot Nothing Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutWicStaffID = ReportAbout.AppUserID
                            ElseIf Not String.IsNullOrEmpty(ReportAbout.Other) Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutOther = ReportAbout.Other
                            ElseIf Not String.IsNullOrEmpty(ReportAbout.PolicyAndProcedure) Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutPolicyAndProcedure = ReportAbout.PolicyAndProcedure
                            ElseIf ReportAbout.StateID IsNot Nothing Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutStateID = ReportAbout.StateID
                            ElseIf ReportAbout.LocalAgemcyID IsNot Nothing Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutLocalAgencyID = ReportAbout.LocalAgemcyID
                            ElseIf ReportAbout.ClinicID IsNot Nothing Then
                                .IssueReportedAbout = issue.IssueReportedAbout
                                .IssueReportedAboutClinicID = ReportAbout.ClinicID
                            End If
                        End If
                    End If
                End With

                Me.m_CustomerServiceIssueSearchResults.Add(issueVM)
            Next
        Else
            Me.m_CustomerServiceIssueSearchResults = Nothing
            ' The status message text comes from the family search strings in the StringTable.
            Me.PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If

        ' The results list was replaced on the field, not through the property, so this
        ' notification is what rebinds the grid.
        RaisePropertyChanged("CustomerServiceIssueSearchResults")
        ' Set through the property, so its notification fires.
        IsSearchResultsVisible = True
        ' Ends the loading state that ExecuteSearch began before starting the background search.
        Me.IsPageLoading = False
    End Sub

    ''' <summary>
    ''' The command parameter is not used.
    ''' </summary>
    Private Sub OnSearch(value As Object)
        ExecuteSearch()
    End Sub

    Private Sub ExecuteSearch()
        ' Old errors are dropped first, so only the checks below decide whether the search may
        ' run.
        ClearAllValidationErrors()

        ' End-date checks run only when the matching start date is set. Each one also reports a
        ' start date later than its end date.
        If m_IssueCreationStartDate IsNot Nothing Then
            ' Example: a creation start with no creation end adds the IssueCreationEndDate error
            ' here and stops the search.
            Validate("IssueCreationEndDate")
        End If
        If m_IncidentStartDate IsNot Nothing Then
            Validate("IncidentEndDate")
        End If
        If m_TargetResolutionStartDate IsNot Nothing Then
            Validate("TargetResolutionEndDate")
        End If

        ' Users without ViewAllLocalAgencies must have picked an agency or clinic for the location
        ' level they chose. Both rules are rechecked here.
        Validate("SelectedLocalAgency")
        ' Both location rules run even though only one level can be on. The rule for the level
        ' that is off adds nothing.
        Validate("SelectedClinic")
        ' IsValid reflects the errors added by the checks above.
        If Not IsValid Then
            ' On failure the loading state is left alone and no page is requested.
            IsValidationErrorSummaryVisible = True
        Else
            ' OnPageUpdated sets this back to False when the page arrives.
            IsPageLoading = True

            ' Each new search goes back to the first page. Without this, a narrower filter could
            ' ask for a page past its last record.
            PagingController.ResetPageNumber()


            ' Invoke the search functionality on a background thread.
            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Nothing))
        End If
    End Sub

    Private Sub OnPageLoad(e As Object)
        ' The create and edit screens set this flag through SetReRunSearchFlag. A rerun happens
        ' only if the earlier search returned rows; otherwise the flag stays set for the next page
        ' load.
        If m_ReRunSearchFlag Then
            If CustomerServiceIssueSearchResults IsNot Nothing Then
                If CustomerServiceIssueSearchResults.Count > 0 Then
                    ExecuteSearch()
                    m_ReRunSearchFlag = False
                    ' ExecuteSearch may have turned the loading state on. It is turned off here
                    ' right after the search starts, rather than waiting for OnPageUpdated.
                    IsPageLoading = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called by the paging controller for each page. It writes paging and sort values into the
    ''' filter object passed in, so that object carries the last page requested.
    ''' </summary>
    Private Function GetPage(startRecord As Integer, recordCount As Integer, sortFields As List(Of Model.SortDescription), filter As Model.CustomerServiceIssueSearchCriteria) As System.Collections.IEnumerable
        ' Set the paging information on the filter object.
        filter.StartRecord = startRecord + 1
        ' RecordsPerPage is the count the controller asked for on this call.
        filter.RecordsPerPage = recordCount

        ' Set the sort order.
        filter.Sort = Model.SortDescription.GetSortString(sortFields)

        ' The search for customer services runs on the current thread.
        Return CustomerServiceIssue.SearchCustomerServiceIssue(filter)
    End Function

    ''' <summary>
    ''' Returns the count just stored, read back through the property.
    ''' </summary>
    Private Function GetRecordCount(filter As CustomerServiceIssueSearchCriteria) As Integer
        ' Set through the property so the bound count refreshes. The paging controller calls this
        ' with the same filter it pages with.
        Me.TotalRecordCount = CustomerServiceIssue.GetCustomerServiceIssueCount(filter)
        Return Me.TotalRecordCount
    End Function

    ''' <summary>
    ''' Builds the filter from the field values at call time. Each location or party choice becomes
    ''' either a specific ID or an Is flag, never both for one choice.
    ''' </summary>
    Private Function GetSearchCriteria() As CustomerServiceIssueSearchCriteria
        Dim c As New CustomerServiceIssueSearchCriteria

        ' The issue ID is entered as text. Text that is not a whole number, like a blank ID, gives
        ' an empty Integer? and no ID filter.
        Dim parsedIssueID As Integer
        If Integer.TryParse(m_IssueID, parsedIssueID) Then
            c.IssueID = parsedIssueID
        Else
            c.IssueID = New Integer?
        End If
        ' Confidential issues are included only for users with ViewConfidentailIssue access.
        c.ShowConfidentialIssues = SecurityManager.HasAccess(SecurableItem.ViewConfidentailIssue, True)
        ' Dates are passed as entered. Range checks happen in Validate before a search runs.
        c.IssueCreationStartDate = m_IssueCreationStartDate
        c.IssueCreationEndDate = m_IssueCreationEndDate
        c.IncidentStartDate = m_IncidentStartDate
        c.IncidentEndDate = m_IncidentEndDate
        c.TargetResolutionStartDate = m_TargetResolutionStartDate
        c.TargetResolutionEndDate = m_TargetResolutionEndDate
        c.ResolutionDate = m_ResolutionDate
        ' This screen offers no resolution reason, so the reason is sent empty on every search.
        c.ResolutionReasonID = New Integer?

        ' Each of these three filters keeps the criteria's default when nothing is chosen.
        If m_SelectedCustomerServiceIssueType IsNot Nothing Then
            c.IssueTypeID = m_SelectedCustomerServiceIssueType.ID
        End If

        If m_SelectedCustomerServiceIssueStatus IsNot Nothing Then
            c.IssueStatusID = m_SelectedCustomerServiceIssueStatus.ID
        End If

        If m_SelectedAssignedToRole IsNot Nothing Then
            c.AssignedToRoleID = m_SelectedAssignedToRole.ID
        End If
        'Assign Location To
        If m_IsLocationStateWide Then
            If SelectedStateAgency IsNot Nothing Then
                c.StateID = m_SelectedStateAgency.ID
            Else
                c.IsAssignedToStateOffice = True
            End If
        ElseIf m_IsLocationLocalAgency Then
            If m_SelectedLocalAgency IsNot Nothing Then

                c.LocalAgencyID = m_SelectedLocalAgency.ID
            Else
                c.IsAssignedToLocalAgency = True
            End If
        ElseIf m_IsLocationClinic Then
            If m_SelectedClinic IsNot Nothing Then
                c.ClinicID = m_SelectedClinic.ID
            Else
                c.IsAssignedToClinic = True
            End If
        End If
        ' A specific party is sent only when both the entered ID and the looked-up record are
        ' present. For example, Family chosen with a blank WIC ID sends only IsReportedByFamily.
        If m_IsReportedByFamily Then
            If Not String.IsNullOrEmpty(m_SelectedReportedByWICID) AndAlso Not Me.m_SelectedReportedByFamily Is Nothing Then
                c.ReportedByFamilyID = Me.m_SelectedReportedByFamily.ID
            Else
                c.IsReportedByFamily = True
            End If
        ElseIf m_IsReportedByVendor Then
            If Not String.IsNullOrEmpty(m_SelectedReportedByVendorID) AndAlso Not Me.m_SelectedReportedByVendor Is Nothing Then
                c.ReportedbyVendorID = Me.m_SelectedReportedByVendor.ID
            Else
                c.IsReportedByVendor = True
            End If
        ElseIf m_IsReportedByWicStaff Then
            If Not String.IsNullOrEmpty(m_SelectedReportedByWICStaffUserName) AndAlso Not Me.m_SelectedReportedByWICStaff Is Nothing Then
                c.ReportedByWICStaffID = Me.m_SelectedReportedByWICStaff.ID
            Else
                c.IsReportedByWICStaff = True
            End If
        ElseIf m_IsReportedByOther Then
            If Not String.IsNullOrEmpty(m_ReportedByOther) Then
                c.ReportedByOther = m_ReportedByOther
            Else
                c.IsReportedByOther = True
            End If
        ElseIf m_IsReportedByAnonymous Then
            ' Anonymous has no ID or text, so only the flag is sent.
            c.ReportedByAnonymouse = True
        End If

        If m_IsReportedAboutFamily Then
            If Not String.IsNullOrEmpty(m_SelectedReportedAboutWICID) AndAlso Not Me.m_SelectedReportedAboutFamily Is Nothing Then
                c.ReportedAboutFamilyID = Me.m_SelectedReportedAboutFamily.ID
            Else
                c.IsReportedAboutFamily = True
            End If
        ElseIf m_IsReportedAboutVendor Then
            If Not String.IsNullOrEmpty(m_SelectedReportedAboutVendorID) AndAlso Not Me.m_SelectedReportedAboutVendor Is Nothing Then
                c.ReportedAboutVendorID = Me.m_SelectedReportedAboutVendor.ID
            Else
                c.IsReportedAboutVendor = True
            End If
        ElseIf m_IsReportedAboutWicStaff Then
            If Not String.IsNullOrEmpty(m_SelectedReportedAboutWICStaffUserName) AndAlso Not Me.m_SelectedReportedAboutWICStaff Is Nothing Then
                c.ReportedAboutWICStaffID = Me.m_SelectedReportedAboutWICStaff.ID
            Else
                c.IsReportedAboutWICStaff = True
            End If
        ElseIf m_IsReportedAboutOther Then
            If Not String.IsNullOrEmpty(m_ReportedAboutOther) Then
                c.ReportedAboutOther = m_ReportedAboutOther
            Else
                c.IsReportedAboutOther = True
            End If
        ElseIf m_IsReportedAboutPolicyAndProcedure Then
            If Not String.IsNullOrEmpty(m_ReportedAboutPolicyAndProcedure) Then
                c.ReportedAboutPolicyAndProcedure = m_ReportedAboutPolicyAndProcedure
            Else
                c.IsReportedAboutPolicyAndProcedure = True
            End If
        ElseIf m_IsReportedAboutLocation Then   'Location is selected
            ' Inside the Location choice, the level flags are read in this order: state, local
            ' agency, clinic.
            If m_IsLocationReportedAboutStateWide Then
                If m_SelectedReportedAboutStateAgency IsNot Nothing Then
                    c.ReportedAboutStateID = m_SelectedReportedAboutStateAgency.ID
                Else
                    c.IsReportedAboutStateAgency = True
                End If
            ElseIf m_IsLocationReportedAboutLocalAgency Then
                If m_SelectedReportedAboutLocalAgency IsNot Nothing Then
                    c.ReportedAboutLocalAgencyID = m_SelectedReportedAboutLocalAgency.ID
                Else
                    c.IsReportedAboutLocalAgency = True
                End If
            ElseIf m_IsLocationReportedAboutClinic Then
                If m_SelectedReportedAboutClinic IsNot Nothing Then
                    c.ReportedAboutClinicID = m_SelectedReportedAboutClinic.ID
                Else
                    c.IsReportedAboutClinic = True
                End If
            Else
                c.IsReportedAboutLocation = True
            End If
        End If
        Return c
    End Function

    Private Sub OnThreadedSearch(value As Object)
        ' The search is started on a background task, but this Invoke hands all the work back to
        ' the UI thread and waits for it. The criteria are read from bound fields and the page is
        ' fetched here, so OnPageUpdated also runs on that thread.
        Shell.UIDispatcher.Invoke(New System.Action(Sub()
                                                        ' The filter is rebuilt from the fields as they are
                                                        ' at search time. The filter set in Initialize
                                                        ' reflects only the starting state.
                                                        PagingController.Filter = GetSearchCriteria()
                                                        PagingController.UpdatePage()
                                                    End Sub))
    End Sub

    ''' <summary>
    ''' The parameter is not used. A fresh CreateCustomerServiceIssue is built for each command,
    ''' with no issue passed in.
    ''' </summary>
    Public Sub OnCreateNewIssueCommand(Navigate As Object)
        Dim vm As New CreateCustomerServiceIssue
        ' A new issue saved on the create screen sets the rerun flag in the same way.
        AddHandler vm.SetReRunSearchFlag, AddressOf SetReRunSearchFlag
        ' Navigation goes through the event aggregator, with the same view name that
        ' OnOpenCustomerServiceIssueCommand publishes.
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload With {.View = "CreateCustomerServiceIssue", .ViewModel = vm})
    End Sub

    Public Sub OnClearAllFields(NavigateTo As Object)
        ' Setting the category back to NotSelected removes the issue type filter.
        m_SelectedIssueTypeCategory = IssueTypeCategory.NotSelected
        ' The dates are cleared on the fields, so their per-field validation does not run. All
        ' errors are cleared at the end instead.
        m_IssueCreationStartDate = Nothing
        m_IssueCreationEndDate = Nothing
        m_IncidentStartDate = Nothing
        m_IncidentEndDate = Nothing
        m_TargetResolutionStartDate = Nothing
        m_TargetResolutionEndDate = Nothing
        ' These three go through their setters, so each raises a notification.
        Me.ResolutionDate = Nothing
        Me.SelectedCustomerServiceIssueType = Nothing
        Me.SelectedCustomerServiceIssueStatus = Nothing
        ' The role is cleared on the field here and again through the setter below, which raises
        ' its notification.
        m_SelectedAssignedToRole = Nothing
        ' Setting these to False only raises notifications, since the setters act only on True.
        ' The selections are cleared separately below.
        Me.IsLocationStateWide = False
        Me.IsLocationLocalAgency = False
        Me.IsLocationClinic = False
        ' These three go through their setters. The agency and clinic setters run validation, and
        ' ClearAllValidationErrors removes any errors they add at the end.
        Me.SelectedStateAgency = Nothing
        Me.SelectedLocalAgency = Nothing
        Me.SelectedClinic = Nothing
        Me.SelectedAssignedToRole = Nothing
        ' Cleared through its setter, so the box empties.
        Me.IssueID = Nothing
        Me.m_IsReportedByFamily = False
        Me.m_IsReportedByVendor = False
        Me.m_IsReportedByWicStaff = False
        Me.m_IsReportedByOther = False
        Me.m_IsReportedByAnonymous = False

        Me.m_IsReportedAboutFamily = False
        Me.m_IsReportedAboutVendor = False
        Me.m_IsReportedAboutWicStaff = False
        Me.m_IsReportedAboutOther = False
        Me.m_IsReportedAboutPolicyAndProcedure = False
        Me.m_IsReportedAboutLocation = False
        Me.m_IsLocationReportedAboutClinic = False
        Me.m_IsLocationReportedAboutLocalAgency = False
        Me.m_IsLocationReportedAboutStateWide = False

        ' Every typed ID is cleared together with its looked-up record, so no earlier lookup
        ' result survives the clear.
        Me.m_SelectedReportedByWICID = Nothing
        Me.m_SelectedReportedByFamily = Nothing
        Me.m_SelectedReportedByVendorID = Nothing
        Me.m_SelectedReportedByVendor = Nothing
        Me.m_SelectedReportedByWICStaffUserName = Nothing
        Me.m_SelectedReportedByWICStaff = Nothing
        Me.m_ReportedByOther = Nothing
        Me.m_SelectedReportedAboutWICID = Nothing
        Me.m_SelectedReportedAboutFamily = Nothing
        Me.m_SelectedReportedAboutVendorID = Nothing
        Me.m_SelectedReportedAboutVendor = Nothing
        Me.m_SelectedReportedAboutWICStaffUserName = Nothing
        Me.m_SelectedReportedAboutWICStaff = Nothing
        Me.m_ReportedAboutOther = Nothing
        Me.m_ReportedAboutPolicyAndProcedure = Nothing
        Me.m_SelectedReportedAboutStateAgency = Nothing
        Me.m_SelectedReportedAboutLocalAgency = Nothing
        Me.m_SelectedReportedAboutClinic = Nothing
        ' Restores the default location for restricted users, the same as Initialize.
        If Not Me.CanViewAllLocalAgencies Then
            m_IsLocationLocalAgency = True
            m_SelectedLocalAgency = Me.LocalAgenciesForUser.FirstOrDefault
        End If
        ' Runs after every setter above, so errors those setters added during the reset are
        ' removed too.
        ClearAllValidationErrors()
        ' Raised once for everything changed above, since most fields were set directly.
        RaisePropertyChanged()
    End Sub

    ''' <summary>
    ''' The parameter is not used, and nothing on this page is cleared before going back.
    ''' </summary>
    Private Sub OnCancelSearchCommand(value As Object)
        ' Leaves the page by asking the navigation manager to go back.
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnOpenCustomerServiceIssueCommand(value As Object)
        ' The view name published with the payload.
        Const CREATE_CUSTOMER_SERVICE_ISSUE_VIEW_MODEL As String = "CreateCustomerServiceIssue"
        m_SelectedCustomerServiceToBeEdited = value
        ' The command parameter must be a CustomerServiceIssueVM row, or this cast throws.
        Dim SelectedCustSerIssue As CustomerServiceIssueVM = CType(m_SelectedCustomerServiceToBeEdited, CustomerServiceIssueVM)
        ' Raise the navigate event to the Menu View.
        With EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            ' The selected row is handed to the CreateCustomerServiceIssue constructor.
            Dim vm As New CreateCustomerServiceIssue(SelectedCustSerIssue)
            ' The edit screen calls back here, so returning to this page reruns the search.
            AddHandler vm.SetReRunSearchFlag, AddressOf SetReRunSearchFlag

            Dim p As New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload()

            p.View = CREATE_CUSTOMER_SERVICE_ISSUE_VIEW_MODEL
            p.ViewModel = vm
            ' Publish sends the payload to whatever subscribes to this navigation event.
            .Publish(p)

        End With
    End Sub

    ''' <summary>
    ''' Runs when the create or edit screen raises its SetReRunSearchFlag event. Only the flag is
    ''' set here; OnPageLoad acts on it later.
    ''' </summary>
    Private Sub SetReRunSearchFlag()
        m_ReRunSearchFlag = True
    End Sub

    ''' <summary>
    ''' Runs one named check and writes errors through AddValidationError. A name with no matching
    ''' case only updates the summary flag.
    ''' </summary>
    Private Sub Validate(propertyName As String)
        Select Case propertyName
            ' Example: with a start one day after the end, both the start check and the end check
            ' add the ordering message under IssueCreationStartDate.
            Case "IssueCreationStartDate"
                Me.ClearValidationErrors("IssueCreationStartDate")
                If Me.m_IssueCreationStartDate IsNot Nothing Then
                    ' Date-pair rules: a start after the end, or an end with no start, is an error
                    ' on the start date. A start with no end is an error on the end date.
                    If Me.m_IssueCreationEndDate IsNot Nothing AndAlso Me.m_IssueCreationStartDate > Me.m_IssueCreationEndDate Then
                        Me.AddValidationError("IssueCreationStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueCreationStartDate, MessageType.Erratum)
                    End If
                Else
                    If Me.m_IssueCreationEndDate IsNot Nothing Then
                        Me.AddValidationError("IssueCreationStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueCreationStartDateEmpty, MessageType.Erratum)
                    End If
                End If
            Case "IssueCreationEndDate"
                Me.ClearValidationErrors("IssueCreationEndDate")
                If Me.m_IssueCreationEndDate IsNot Nothing Then
                    If Me.m_IssueCreationStartDate IsNot Nothing Then
                        If Me.m_IssueCreationStartDate > Me.m_IssueCreationEndDate Then
                            ' This error goes under the start-date key even though the end date
                            ' changed, so ordering and missing-start messages always show on the
                            ' start field.
                            Me.AddValidationError("IssueCreationStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueCreationStartDate, MessageType.Erratum)
                        End If
                    Else
                        Me.AddValidationError("IssueCreationStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueCreationStartDateEmpty, MessageType.Erratum)
                    End If
                Else
                    If Me.m_IssueCreationStartDate IsNot Nothing Then
                        Me.AddValidationError("IssueCreationEndDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IssueCreationEndDate, MessageType.Erratum)
                    End If
                End If
            ' The incident and target resolution checks use the same rules and key placement as
            ' the creation dates.
            Case "IncidentStartDate"
                Me.ClearValidationErrors("IncidentStartDate")
                If Me.m_IncidentStartDate IsNot Nothing Then
                    If Me.m_IncidentEndDate IsNot Nothing Then
                        If Me.m_IncidentStartDate > Me.m_IncidentEndDate Then
                            Me.AddValidationError("IncidentStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentStartDate, MessageType.Erratum)
                        End If
                    End If
                Else
                    If Me.m_IncidentEndDate IsNot Nothing Then
                        Me.AddValidationError("IncidentStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentStartDateEmpty, MessageType.Erratum)
                    End If
                End If
            Case "IncidentEndDate"
                Me.ClearValidationErrors("IncidentEndDate")
                If Me.m_IncidentEndDate IsNot Nothing Then
                    If Me.m_IncidentStartDate IsNot Nothing Then
                        If Me.m_IncidentStartDate > Me.m_IncidentEndDate Then
                            Me.AddValidationError("IncidentStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentStartDate, MessageType.Erratum)
                        End If
                    Else
                        Me.AddValidationError("IncidentStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentStartDateEmpty, MessageType.Erratum)
                    End If
                Else
                    If Me.m_IncidentStartDate IsNot Nothing Then
                        Me.AddValidationError("IncidentEndDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.IncidentEndDate, MessageType.Erratum)
                    End If
                End If
            Case "TargetResolutionStartDate"
                Me.ClearValidationErrors("TargetResolutionStartDate")
                If Me.m_TargetResolutionStartDate IsNot Nothing Then
                    If Me.m_TargetResolutionEndDate IsNot Nothing Then
                        If Me.m_TargetResolutionStartDate > Me.m_TargetResolutionEndDate Then
                            Me.AddValidationError("TargetResolutionStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetResolutionStartDate, MessageType.Erratum)
                        End If
                    End If
                Else
                    If Me.m_TargetResolutionEndDate IsNot Nothing Then
                        Me.AddValidationError("TargetResolutionStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetResolutionStartDateEmpty, MessageType.Erratum)
                    End If
                End If
            Case "TargetResolutionEndDate"
                Me.ClearValidationErrors("TargetResolutionEndDate")
                If Me.m_TargetResolutionEndDate IsNot Nothing Then
                    If Me.m_TargetResolutionStartDate IsNot Nothing Then
                        If Me.m_TargetResolutionStartDate > Me.m_TargetResolutionEndDate Then
                            Me.AddValidationError("TargetResolutionStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetResolutionStartDate, MessageType.Erratum)
                        End If
                    Else
                        Me.AddValidationError("TargetResolutionStartDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetResolutionStartDateEmpty, MessageType.Erratum)
                    End If
                Else
                    If Me.m_TargetResolutionStartDate IsNot Nothing Then
                        Me.AddValidationError("TargetResolutionEndDate", StringTable.CustomerServiceIssue.ValidationErrorMessages.TargetResolutionEndDate, MessageType.Erratum)
                    End If
                End If
            Case "SelectedLocalAgency"
                Me.ClearValidationErrors("SelectedLocalAgency")
                ' Only users without ViewAllLocalAgencies who picked the local-agency level must
                ' choose an agency.
                If Not Me.CanViewAllLocalAgencies AndAlso Me.IsLocationLocalAgency AndAlso Me.SelectedLocalAgency Is Nothing Then
                    Me.AddValidationError("SelectedLocalAgency", StringTable.CustomerServiceIssue.ValidationErrorMessages.AssignedToLocalAgency, MessageType.Erratum)
                End If
            Case "SelectedClinic"
                Me.ClearValidationErrors("SelectedClinic")
                ' Same restricted-user rule, applied to the clinic level.
                If Not Me.CanViewAllLocalAgencies AndAlso Me.IsLocationClinic Then
                    If Me.SelectedClinic Is Nothing Then
                        Me.AddValidationError("SelectedClinic", StringTable.CustomerServiceIssue.ValidationErrorMessages.AssignedToClinic, MessageType.Erratum)
                    End If
                End If
        End Select

        ' After every check, summary visibility follows IsValid, including errors from other
        ' fields.
        If Not Me.IsValid Then
            Me.IsValidationErrorSummaryVisible = True
        Else
            Me.IsValidationErrorSummaryVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Other and Anonymous open no popup, so the command does nothing for them.
    ''' </summary>
    Private Sub OnReportedBySearch(Navigate As Object)
        If Me.m_IsReportedByFamily Then
            ' The family popup raises its cancel event so OnCanceledClicked closes it. The popup
            ' opens with the clinic location preset.
            Me.CustomerServiceReportedByFamilySearch.OnCancelRaiseEvent = True
            Me.CustomerServiceReportedByFamilySearch.IsLocationClinic = True
            Me.CustomerServiceReportedByFamilySearch.ShowPopup = True
        ElseIf Me.m_IsReportedByVendor Then
            Me.CustomerServiceReportedByVendorSearch.ShowPopup = True
        ElseIf Me.m_IsReportedByWicStaff Then
            ' Staff search popups open with the user field not editable.
            Me.CustomerServiceReportedByWICStaffSearch.IsUserEditable = False
            Me.CustomerServiceReportedByWICStaffSearch.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Closes the family popup when its cancel event fires.
    ''' </summary>
    Private Sub OnReportedByFamilySearchCancelled()
        Me.CustomerServiceReportedByFamilySearch.ShowPopup = False
    End Sub

    ''' <summary>
    ''' Same popup choice as OnReportedBySearch, for the reported-about side.
    ''' </summary>
    Private Sub OnReportedAboutSearch(Navigate As Object)
        If Me.m_IsReportedAboutFamily Then
            Me.CustomerServiceReportedAboutFamilySearch.OnCancelRaiseEvent = True
            Me.CustomerServiceReportedAboutFamilySearch.IsLocationClinic = True
            Me.CustomerServiceReportedAboutFamilySearch.ShowPopup = True
        ElseIf Me.m_IsReportedAboutVendor Then
            Me.CustomerServiceReportedAboutVendorSearch.ShowPopup = True
        ElseIf Me.m_IsReportedAboutWicStaff Then
            Me.CustomerServiceReportedAboutWICStaffSearch.IsUserEditable = False
            Me.CustomerServiceReportedAboutWICStaffSearch.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Closes the reported-about family popup when its cancel event fires.
    ''' </summary>
    Private Sub OnReportedAboutFamilySearchCancelled()
        Me.CustomerServiceReportedAboutFamilySearch.ShowPopup = False
    End Sub

    Private Sub OnReportedByFamilySearchResultSelected(Participant As Tormevo.Model.FamilySearch_Result)
        ' Fields are set directly so the WIC ID setter does not repeat the lookup or show its
        ' message box. Only the ID is raised.
        Me.m_SelectedReportedByFamily = Family.GetFamily(Participant.FamilyID)
        ' The WIC ID text comes from the search result, while the family comes from a new
        ' GetFamily call by FamilyID.
        Me.m_SelectedReportedByWICID = Participant.WicID

        Me.m_CustomerServiceReportedByFamilySearch.ShowPopup = False
        RaisePropertyChanged("SelectedReportedByWICID")
    End Sub

    Private Sub OnReportedByVendorSearchResultSelected(Vendor As VendorSearchResult)
        ' A null pick just closes the popup and keeps the earlier selection.
        If Vendor Is Nothing Then
            Me.m_CustomerServiceReportedByVendorSearch.ShowPopup = False
        Else
            Dim vendorId As String
            ' The first character of the result's WicID is dropped before lookup and storage. A
            ' 6-character WicID becomes a 5-character ID. A WicID that is empty or Nothing makes
            ' this throw.
            vendorId = Vendor.WicID.Substring(1)
            ' The shortened ID is looked up with Vendor.GetVendorByWicID. A miss stores Nothing
            ' with no message, and GetSearchCriteria then sends only IsReportedByVendor.
            Me.m_SelectedReportedByVendor = Tormevo.Model.Vendor.GetVendorByWicID(vendorId)
            Me.m_SelectedReportedByVendorID = vendorId

            Me.m_CustomerServiceReportedByVendorSearch.ShowPopup = False
            RaisePropertyChanged("SelectedReportedByVendorID")
        End If
    End Sub

    ''' <summary>
    ''' The parameter named AppUser hides the AppUser type inside this method. A Nothing argument
    ''' makes the UserName read throw.
    ''' </summary>
    Private Sub OnReportedByWICSearchResultSelected(AppUser As AppUserVM)
        ' The picked user is stored as is; no username lookup runs.
        Me.m_SelectedReportedByWICStaff = AppUser
        Me.m_SelectedReportedByWICStaffUserName = AppUser.UserName

        Me.m_CustomerServiceReportedByWICStaffSearch.ShowPopup = False
        RaisePropertyChanged("SelectedReportedByWICStaffUserName")
    End Sub

    Private Sub OnReportedAboutFamilySearchResultSelected(Participant As Tormevo.Model.FamilySearch_Result)
        ' Same handling as the reported-by family pick, on the reported-about fields.
        Me.m_SelectedReportedAboutFamily = Family.GetFamily(Participant.FamilyID)
        Me.m_SelectedReportedAboutWICID = Participant.WicID

        Me.m_CustomerServiceReportedAboutFamilySearch.ShowPopup = False
        RaisePropertyChanged("SelectedReportedAboutWICID")
    End Sub

    Private Sub OnReportedAboutVendorSearchResultSelected(Vendor As VendorSearchResult)
        If Vendor Is Nothing Then
            Me.m_CustomerServiceReportedAboutVendorSearch.ShowPopup = False
        Else

            Dim vendorId As String
            ' Drops the first character, as the reported-by vendor handler does.
            vendorId = Vendor.WicID.Substring(1)
            Me.m_SelectedReportedAboutVendor = Tormevo.Model.Vendor.GetVendorByWicID(vendorId)
            Me.m_SelectedReportedAboutVendorID = vendorId
            Me.m_CustomerServiceReportedAboutVendorSearch.ShowPopup = False

            RaisePropertyChanged("SelectedReportedAboutVendorID")
        End If
    End Sub

    Private Sub OnReportedAboutWICSearchResultSelected(AppUser As AppUserVM)
        ' Stores the picked user directly, as on the reported-by side.
        Me.m_SelectedReportedAboutWICStaff = AppUser
        Me.m_SelectedReportedAboutWICStaffUserName = AppUser.UserName

        Me.m_CustomerServiceReportedAboutWICStaffSearch.ShowPopup = False
        RaisePropertyChanged("SelectedReportedAboutWICStaffUserName")
    End Sub

#End Region

#End Region
#Region "Relay Commands"
    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            ' A new command is built on every read. Each command's can-execute check asks
            ' SecurityManager at that moment.
            Return New RelayCommand(AddressOf OnPageLoad, Function(x) SecurityManager.HasAccess(SecurableItem.SaveCustomerServiceIssue))
        End Get
    End Property

    ''' <summary>
    ''' The two party search commands use the same access check as page load.
    ''' </summary>
    Public ReadOnly Property ReportedBySearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedBySearch, Function(x) SecurityManager.HasAccess(SecurableItem.SaveCustomerServiceIssue))
        End Get
    End Property
    Public ReadOnly Property ReportedAboutSearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReportedAboutSearch, Function(x) SecurityManager.HasAccess(SecurableItem.SaveCustomerServiceIssue))
        End Get
    End Property
    Public ReadOnly Property OpenCustomerServiceIssueCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenCustomerServiceIssueCommand, Function(x) SecurityManager.HasAccess(60000, True))
        End Get
    End Property
    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' Searching is allowed only with FilterByClinicOrLocalAgencyOrState access.
            Return New RelayCommand(AddressOf OnSearch, Function(x) SecurityManager.HasAccess(SecurableItem.FilterByClinicOrLocalAgencyOrState)) 'SharedAccess
        End Get
    End Property

    ''' <summary>
    ''' Built without a can-execute function, unlike the commands above.
    ''' </summary>
    Public ReadOnly Property ClearAllFieldsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearAllFields)
        End Get
    End Property
    Public ReadOnly Property CancelSearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelSearchCommand)
        End Get
    End Property
    Public ReadOnly Property CreateNewIssueCommand As ICommand
        Get
            ' Creating an issue needs update access, not just access, to SaveCustomerServiceIssue.
            Return New RelayCommand(AddressOf OnCreateNewIssueCommand, Function(x) SecurityManager.HasUpdateAccess(SecurableItem.SaveCustomerServiceIssue))
        End Get
    End Property

#End Region
    ''' <summary>
    ''' NotSelected is the cleared state; it and CivilRight both show every issue type.
    ''' </summary>
    Enum IssueTypeCategory
        ''' <summary>
        ''' Zero is also the category value that CustomerServiceIssueTypes keeps under every filter.
        ''' </summary>
        CivilRight = 0
        Family = 1
        WICStaff = 2
        Vendor = 3
        PolicyAndProcedure = 4
        Other = 5
        Location = 6
        ''' <summary>
        ''' Set by Initialize and OnClearAllFields. No reported-about choice sets it.
        ''' </summary>
        NotSelected = 7

    End Enum

End Class
