' Backs a user search screen. Criteria properties and location selections are gathered by
' GetAppUserSearchFilter into an AppUserSearchFilter. The paging controller hands that filter back
' to GetPage and GetRecordCount, which query AppUser. When a page arrives, OnPageUpdated wraps the
' rows in AppUserVM objects, adding clinic role and approval data in role modification mode, and
' selects the first row. The constructors decide which user types may be searched, either through
' security checks or fixed to one type for clinic or local agency scoped role work. All of them
' finish in Initialize, which wires the paging controller. State agency, local agency and clinic
' lookup lists are cached in shared fields used by every instance, and the offered clinics are
' derived from the selected local agencies.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Collections.ObjectModel
Imports Tormevo.Framework
Imports System.Collections.Specialized
Imports System.Windows.Input
Imports System.Collections.Concurrent
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Services

Public Class AppUserSearch
    Inherits ViewModelBase

#Region "Private Members"
    Private m_UserID As String
    Private m_IsUserIDExact As Boolean

    Private m_FirstName As String
    Private m_IsFirstNameExact As Boolean

    Private m_LastName As String
    Private m_IsLastNameExact As Boolean

    ''' <summary>
    ''' Backing store for UserTypes. Its IDs become ManageableAppUserTypeIDs in every filter, so it
    ''' bounds which user types a search can return.
    ''' </summary>
    Private m_UserTypes As New ObservableCollection(Of AppUserType)
    Private m_SelectedAppUserType As AppUserType
    Private m_AppRoles As ObservableCollection(Of AppRoleVM)
    Private m_EmailAddress As String
    Private m_ActiveUsersOnly As Boolean = False
    Private m_IsArchivedUsersSelectionVisible As Boolean = True
    Private m_ArchivedUsersOnly As Boolean = False
    Private m_LockedUsersOnly As Boolean = False
    Private m_NoResultMessage As String
    Private m_SelectedAppRole As AppRoleVM

    Private m_SelectedLocalAgency As LocalAgency

    Private m_Clinics As ObservableCollection(Of Model.Clinic) = New ObservableCollection(Of Model.Clinic)
    Private m_SelectedClinic As Model.Clinic

    ''' <summary>
    ''' When set, type 2 users are offered without the SearchClinicians check, and double clicks on
    ''' results are always allowed.
    ''' </summary>
    Private m_IsCustomerServiceIssue As Boolean

    Private m_SearchResults As ObservableCollection(Of AppUserVM)
    Private m_IsSearchResultsVisible As Boolean = False

    Private m_SelectedPerson As AppUserVM

    Private m_SelectedIndex As Integer

    Private m_ModifyUserRolesButtonVisible As Boolean = False

    Private m_SearchHeader As String = "Search Criteria"

    Private m_UsedAsControl As Boolean
    Private m_IsSearchCriteriaVisible As Boolean = True
    ''' <summary>
    ''' Raw page of AppUser rows from the last paging update, kept before it is wrapped into
    ''' AppUserVM objects.
    ''' </summary>
    Private m_ModelSearchResults As List(Of AppUser)

    ''' <summary>
    ''' Set only by the scoped constructor. Together with m_IsInClinicMode and m_LocalAgencyID it
    ''' picks whether OnPageUpdated loads role data for one clinic or for one local agency.
    ''' </summary>
    Private m_ClinicID As Integer
    Private m_IsInClinicMode As Boolean = False
    Private m_LocalAgencyID As Integer

    Private m_AppUserSearchMode As AppUserSearchMode
    Private m_IsAppUserTypeSelectionVisible As Boolean
    Private m_EditUserProfileVisible As Boolean

    Private m_ApproveUserEducationsVisible As Boolean = False

    Private m_TotalRecordCount As Integer
    ''' <summary>
    ''' The controller is given GetPage and GetRecordCount as callbacks. Its PageUpdated event is
    ''' handled by OnPageUpdated once Initialize has run.
    ''' </summary>
    Private m_PagingController As New PagingFilteredDataGridController(Of AppUserSearchFilter)(AddressOf GetPage, AddressOf GetRecordCount)

    ''' <summary>
    ''' Shared lookup caches filled by GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds. Every
    ''' construction refreshes them, so all instances see the most recently loaded lists.
    ''' </summary>
    Private Shared m_StateAgencyNames As List(Of StateAgency)
    Private Shared m_LocalAgencyNamesAndAlternateIds As List(Of LocalAgency)
    Private Shared m_ClinicNamesAndAlternateIds As List(Of Model.Clinic)

    Private m_IsCancelVisible As Boolean = False
    Private m_IsUserEditable As Boolean = True
    Private m_StatesEnabled As Boolean = False
    Private m_LocalsEnabled As Boolean = False
    Private m_SelectAllLocals As Boolean
    Private m_LocalAgencies As New ObservableCollection(Of LocalAgency)
    Private m_ClinicsEnabled As Boolean = False
    Private m_SelectAllClinics As Boolean
    ''' <summary>
    ''' The selection collections start as observable collections. The SelectedLocals accessors rely
    ''' on this when they cast to INotifyCollectionChanged.
    ''' </summary>
    Private m_SelectedLocals As IList(Of LocalAgency) = New ThreadSafeObservableCollection(Of LocalAgency)()
    Private m_SelectedClinics As IList(Of Model.Clinic) = New ThreadSafeObservableCollection(Of Model.Clinic)()

#End Region

#Region "Public Events"
    ''' <summary>
    ''' OnSearchResultSelection fires from the SelectedPerson setter. ModifyUserRoleDetails and
    ''' SelectedAppUser fire from the command handlers.
    ''' </summary>
    Public Event OnSearchResultSelection()
    Public Event OnSearchClicked()
    Public Event ModifyUserRoleDetails()
    Public Event SelectedAppUser(AppUser As AppUserVM)
#End Region

#Region "Construction and Initialization"

    Public Sub New()
        LoadInitialValues()
    End Sub

    ''' <summary>
    ''' Stores the customer service flag before LoadInitialValues, because the user type checks
    ''' there read it.
    ''' </summary>
    Public Sub New(IsCustomerServiceIssue As Boolean)
        m_IsCustomerServiceIssue = IsCustomerServiceIssue
        LoadInitialValues()
    End Sub

    ''' <summary>
    ''' Scoped constructor for work tied to one clinic or one local agency. The matching nullable
    ''' argument must have a value, or .Value throws InvalidOperationException. Unlike the other
    ''' constructors, it skips LoadInitialValues, so only the configured type with ID 2 is
    ''' searchable. In modes other than RoleModification, the type selector flag keeps its default
    ''' of False.
    ''' </summary>
    Public Sub New(ClinicID As Integer?, LocalAgencyID As Integer?, IsInClinicMode As Boolean, Mode As AppUserSearchMode)

        ListenforErrorChanges = True

        If IsInClinicMode Then
            m_ClinicID = ClinicID.Value
            m_IsInClinicMode = True
        Else
            m_LocalAgencyID = LocalAgencyID.Value
            m_IsInClinicMode = False
        End If

        m_AppUserSearchMode = Mode

        ' SingleOrDefault adds Nothing when configuration has no type 2, and it throws when more
        ' than one exists.
        UserTypes.Add(Configuration.Current.AppUserTypes.Where(Function(x) x.ID = 2).SingleOrDefault())
        ' In role modification the single type is preselected and its selector hidden, so searches
        ' always carry SelectedAppUserTypeID 2.
        If (Mode = AppUserSearchMode.RoleModification) Then
            m_SelectedAppUserType = UserTypes.Where(Function(x) x.ID = 2).FirstOrDefault()
            ModifyUserRolesButtonVisible = True
            m_IsAppUserTypeSelectionVisible = False
        End If

        Initialize()

    End Sub

    Private Sub LoadInitialValues()

        ListenforErrorChanges = True

        ModifyUserRolesButtonVisible = False
        m_IsAppUserTypeSelectionVisible = True

        'Get the UserTypes
        Dim AppUserTypes = AppUserType.GetAppUserTypeNoSystemUser()
        For Each AppUserType In AppUserTypes
            ' Each user type is admitted by its own permission: type 2 by the customer service
            ' flag or SearchClinicians, type 4 by SearchWebClinicians, and type 3 by
            ' SearchSiteAdmins. Any other ID is never offered.
            If (2 = AppUserType.ID AndAlso (m_IsCustomerServiceIssue Or SecurityManager.HasAccess(SecurityAccessType.SearchClinicians, True))) OrElse
            (4 = AppUserType.ID AndAlso SecurityManager.HasAccess(SecurityAccessType.SearchWebClinicians, True)) OrElse
            (3 = AppUserType.ID AndAlso SecurityManager.HasAccess(SecurityAccessType.SearchSiteAdmins, True)) Then
                UserTypes.Add(AppUserType)
            End If
        Next

        Initialize()

    End Sub

    ''' <summary>
    ''' Subscribes to page updates before building the first filter, so any later UpdatePage result
    ''' reaches OnPageUpdated. It also refreshes the shared lookups that Clinics reads.
    ''' </summary>
    Private Sub Initialize()
        AddHandler PagingController.PageUpdated, AddressOf OnPageUpdated
        ' Thirty rows per page. GetPage receives this through the recordCount argument.
        PagingController.PageSize = 30
        PagingController.Filter = GetAppUserSearchFilter()
        GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds()
    End Sub

    Public Property EditUserProfileVisible As Boolean
        Get
            Return m_EditUserProfileVisible
        End Get
        Set(value As Boolean)
            m_EditUserProfileVisible = value
            RaisePropertyChanged("EditUserProfileVisible")
        End Set
    End Property

    Public Property ApproveUserEducationsVisible As Boolean
        Get
            Return m_ApproveUserEducationsVisible
        End Get
        Set(value As Boolean)
            m_ApproveUserEducationsVisible = value
            RaisePropertyChanged("ApproveUserEducationsVisible")
        End Set
    End Property

    Public ReadOnly Property IsArchivedColumnVisible As Boolean
        Get
            Return m_AppUserSearchMode = AppUserSearchMode.ManageUser
        End Get
    End Property

    Public Property SearchMode As AppUserSearchMode
        Get
            Return m_AppUserSearchMode
        End Get
        Set(value As AppUserSearchMode)
            m_AppUserSearchMode = value
        End Set
    End Property

    Public Property SearchHeader As String
        Get
            Return m_SearchHeader
        End Get
        Set(value As String)
            m_SearchHeader = value
            RaisePropertyChanged("SearchHeader")
        End Set
    End Property

    Public Overridable Property IsSearchCriteriaVisible As Boolean
        Get
            Return m_IsSearchCriteriaVisible
        End Get
        Set(value As Boolean)
            m_IsSearchCriteriaVisible = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Blank text is returned as Nothing, so the filter gets Nothing rather than "" for an empty
    ''' box. LastName and UserID behave the same way.
    ''' </summary>
    Public Property FirstName As String
        Get
            If String.IsNullOrEmpty(m_FirstName) Then
                Return Nothing
            End If
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property IsFirstNameExact As Boolean
        Get
            Return m_IsFirstNameExact
        End Get
        Set(value As Boolean)
            m_IsFirstNameExact = value
            RaisePropertyChanged("IsFirstNameExact")
        End Set
    End Property

    Public Property LastName As String
        Get
            If String.IsNullOrEmpty(m_LastName) Then
                Return Nothing
            End If
            Return m_LastName
        End Get
        Set(value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Public Property IsLastNameExact As Boolean
        Get
            Return m_IsLastNameExact
        End Get
        Set(value As Boolean)
            m_IsLastNameExact = value
            RaisePropertyChanged("IsLastNameExact")
        End Set
    End Property

    Public Property UserID As String
        Get
            If String.IsNullOrEmpty(m_UserID) Then
                Return Nothing
            End If
            Return m_UserID
        End Get
        Set(value As String)
            m_UserID = value
            RaisePropertyChanged("UserID")
        End Set
    End Property

    Public Property IsUserIDExact As Boolean
        Get
            Return m_IsUserIDExact
        End Get
        Set(value As Boolean)
            m_IsUserIDExact = value
            RaisePropertyChanged("IsUserIDExact")
        End Set
    End Property

    Public Property UserTypes As ObservableCollection(Of AppUserType)
        Get
            ' Each read of a non-empty list replaces the backing field with a new collection
            ' sorted by Name and returns that instance. Additions made through the returned
            ' reference therefore land in the field.
            If m_UserTypes IsNot Nothing AndAlso m_UserTypes.Count > 0 Then
                m_UserTypes = New ObservableCollection(Of AppUserType)(m_UserTypes.OrderBy(Function(x) x.Name))
            End If
            Return m_UserTypes
        End Get
        Set(value As ObservableCollection(Of AppUserType))
            m_UserTypes = value
            RaisePropertyChanged("UserTypes")
        End Set
    End Property


    Public Property SelectedAppUserType As AppUserType
        Get
            Return m_SelectedAppUserType
        End Get
        Set(value As AppUserType)
            m_SelectedAppUserType = value
            RaisePropertyChanged("SelectedAppUserType")
        End Set
    End Property

    Public Property SelectedAppRole As AppRoleVM
        Get
            Return m_SelectedAppRole
        End Get
        Set(value As AppRoleVM)
            m_SelectedAppRole = value
            RaisePropertyChanged("SelectedAppRole")
        End Set
    End Property

    Public ReadOnly Property AppRoles As ObservableCollection(Of AppRoleVM)
        Get
            If m_AppRoles Is Nothing Then
                ' Built once per instance on first read: all roles sorted by name, each wrapped in
                ' an AppRoleVM.
                m_AppRoles = New ObservableCollection(Of AppRoleVM)(AppRole.GetAllAppRoles().OrderBy(Function(x) x.Name).Select(Function(x) New AppRoleVM(x)))
            End If
            Return m_AppRoles
        End Get
    End Property

    Public Property EmailAddress As String
        Get
            Return m_EmailAddress
        End Get
        Set(value As String)
            m_EmailAddress = value
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Public Property ActiveUsersOnly As Boolean
        Get
            Return m_ActiveUsersOnly
        End Get
        Set(value As Boolean)
            m_ActiveUsersOnly = value
            ' Active-only and archived-only cannot both be set. Turning active on hides the
            ' archived choice and clears ArchivedUsersOnly. The combined notification below covers
            ' the field written directly here.
            If value Then
                m_IsArchivedUsersSelectionVisible = False
                ArchivedUsersOnly = False
            Else
                IsArchivedUsersSelectionVisible = True
            End If
            RaisePropertyChanged("ActiveUsersOnly", "IsArchivedUsersSelectionVisible")
        End Set
    End Property

    Public Property IsArchivedUsersSelectionVisible As Boolean
        Get
            ' The archived option is shown only in ManageUser mode, whatever the stored flag says.
            Return m_IsArchivedUsersSelectionVisible AndAlso m_AppUserSearchMode = AppUserSearchMode.ManageUser
        End Get
        Set(value As Boolean)
            m_IsArchivedUsersSelectionVisible = value
            RaisePropertyChanged("IsArchivedUsersSelectionVisible")
        End Set
    End Property

    Public Property ArchivedUsersOnly As Boolean
        Get
            Return m_ArchivedUsersOnly
        End Get
        Set(value As Boolean)
            m_ArchivedUsersOnly = value
            RaisePropertyChanged("ArchivedUsersOnly")
        End Set
    End Property

    Public Property LockedUsersOnly As Boolean
        Get
            Return m_LockedUsersOnly
        End Get
        Set(value As Boolean)
            m_LockedUsersOnly = value
            RaisePropertyChanged("LockedUsersOnly")
        End Set
    End Property

    Public Property IsAppUserTypeSelectionVisible As Boolean
        Get
            Return m_IsAppUserTypeSelectionVisible
        End Get
        Set(value As Boolean)
            m_IsAppUserTypeSelectionVisible = value
            RaisePropertyChanged("IsAppUserTypeSelectionVisible")
        End Set
    End Property

    Public Property ModifyUserRolesButtonVisible As Boolean
        Get
            Return m_ModifyUserRolesButtonVisible
        End Get
        Set(value As Boolean)
            m_ModifyUserRolesButtonVisible = value
            RaisePropertyChanged("ModifyUserRolesButtonVisible")
        End Set
    End Property

    Public Property PagingController As PagingFilteredDataGridController(Of AppUserSearchFilter)
        Get
            Return m_PagingController
        End Get
        Private Set(ByVal value As PagingFilteredDataGridController(Of AppUserSearchFilter))
            m_PagingController = value
        End Set
    End Property

    Public Property TotalRecordCount As Integer
        Get
            Return m_TotalRecordCount
        End Get
        Set(value As Integer)
            m_TotalRecordCount = value
            RaisePropertyChanged("TotalRecordCount")
        End Set
    End Property

    ''' <summary>
    ''' Lazy fallback for when the shared cache is empty. Each of these three getters runs the full
    ''' combined fetch and keeps only its own item of the returned tuple.
    ''' </summary>
    Public Shared ReadOnly Property StateAgencyNames As List(Of StateAgency)
        Get
            If Not (m_StateAgencyNames) Is Nothing Then Return m_StateAgencyNames
            m_StateAgencyNames = StateAgency.GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds().Item1
            Return m_StateAgencyNames
        End Get
    End Property

    Public Shared ReadOnly Property LocalAgencyNamesAndAlternateIds As List(Of LocalAgency)
        Get
            If Not (m_LocalAgencyNamesAndAlternateIds) Is Nothing Then Return m_LocalAgencyNamesAndAlternateIds
            m_LocalAgencyNamesAndAlternateIds = StateAgency.GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds().Item2
            Return m_LocalAgencyNamesAndAlternateIds
        End Get
    End Property

    Public Shared ReadOnly Property ClinicNamesAndAlternateIds As List(Of Model.Clinic)
        Get
            If Not (m_ClinicNamesAndAlternateIds) Is Nothing Then Return m_ClinicNamesAndAlternateIds
            m_ClinicNamesAndAlternateIds = StateAgency.GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds().Item3
            Return m_ClinicNamesAndAlternateIds
        End Get
    End Property
    Public ReadOnly Property ClinicToggleTooltipText As String
        Get
            ' Offers "select all" while the toggle is off and "deselect all" while it is on. The
            ' SelectAll setters raise this name alongside their own.
            Return If(SelectAllClinics = False, StringTable.Tooltips.SelectAllClinics, StringTable.Tooltips.DeselectAllClinics)
        End Get
    End Property
    Public ReadOnly Property LocalAgencyToggleTooltipText As String
        Get
            Return If(SelectAllLocals = False, StringTable.Tooltips.SelectAllLocalAgencies, StringTable.Tooltips.DeselectAllLocalAgencies)
        End Get
    End Property

#Region "Search Result Handling"

    Public Property SearchResults As ObservableCollection(Of AppUserVM)
        Get
            Return m_SearchResults
        End Get
        Set(value As ObservableCollection(Of AppUserVM))
            m_SearchResults = value
            RaisePropertyChanged("SearchResults")
        End Set
    End Property

    Public Property IsSearchResultsVisible As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property

    Public Property IsUserEditable As Boolean
        Get
            Return m_IsUserEditable
        End Get
        Set(value As Boolean)
            m_IsUserEditable = value
            RaisePropertyChanged("IsUserEditable")
        End Set
    End Property

    ''' <summary>
    ''' Setting a person raises OnSearchResultSelection rather than a property change. OnPageUpdated
    ''' sets it to the first row of each non-empty page.
    ''' </summary>
    Public Overridable Property SelectedPerson As AppUserVM
        Get
            Return m_SelectedPerson
        End Get
        Set(value As AppUserVM)
            m_SelectedPerson = value
            RaiseEvent OnSearchResultSelection()
        End Set
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return m_SelectedIndex
        End Get
        Set(value As Integer)
            m_SelectedIndex = value
        End Set
    End Property

    Public Property StatesEnabled As Boolean
        Get
            Return m_StatesEnabled
        End Get
        Set(value As Boolean)
            m_StatesEnabled = value
            RaisePropertyChanged("StatesEnabled")
        End Set
    End Property

    Public Property LocalsEnabled As Boolean
        Get
            Return m_LocalsEnabled
        End Get
        Set(value As Boolean)
            m_LocalsEnabled = value
            RaisePropertyChanged("LocalsEnabled")
        End Set
    End Property

    Public Property SelectAllLocals As Boolean
        Get
            Return m_SelectAllLocals
        End Get
        Set(value As Boolean)
            m_SelectAllLocals = value
            ' Selecting all adds every listed local agency through AddUniqueItem. Each addition
            ' raises CollectionChanged, which OnLocationCollectionChanged turns into a Clinics
            ' refresh.
            If (value) Then
                For Each locAgency In LocalAgencies
                    SelectedLocals.AddUniqueItem(locAgency)
                Next
            Else
                ' Deselecting clears the locals and cascades to SelectAllClinics = False, because
                ' the offered clinics are derived from the selected locals.
                SelectedLocals.Clear()
                SelectAllClinics = False
            End If
            RaisePropertyChanged("SelectAllLocals", "LocalAgencyToggleTooltipText")
        End Set
    End Property

    Public Property LocalAgencies As ObservableCollection(Of LocalAgency)
        Get
            Return m_LocalAgencies
        End Get
        Set(value As ObservableCollection(Of LocalAgency))
            m_LocalAgencies = value
            RaisePropertyChanged("LocalAgencies")
        End Set
    End Property

    Public Property ClinicsEnabled As Boolean
        Get
            Return m_ClinicsEnabled
        End Get
        Set(value As Boolean)
            m_ClinicsEnabled = value
            RaisePropertyChanged("ClinicsEnabled")
        End Set
    End Property

    Public Property SelectAllClinics As Boolean
        Get
            Return m_SelectAllClinics
        End Get
        Set(value As Boolean)
            m_SelectAllClinics = value
            If (value) Then
                ' Only clinics under the currently selected local agencies are added, because
                ' Clinics is computed from SelectedLocals.
                For Each selectableClinic In Clinics
                    SelectedClinics.AddUniqueItem(selectableClinic)
                Next
            Else
                SelectedClinics.Clear()
            End If
            RaisePropertyChanged("SelectAllClinics", "ClinicToggleTooltipText")
        End Set
    End Property

#End Region

    Public Property Clinics As IList(Of Model.Clinic)
        Get
            ' Recomputed on every read. Clinics whose LocalAgencyID is among the selected locals
            ' are kept and ordered by DisplayName. For example, selecting locals 5 and 9 yields
            ' only the clinics of those two agencies. This reads the shared field directly, so it
            ' depends on Initialize having loaded the lookups.
            Dim LocalAgencyIDs As List(Of Integer) = SelectedLocals.Select(Function(x) x.ID).ToList
            Dim ClinicList As List(Of Model.Clinic) = m_ClinicNamesAndAlternateIds.Where(Function(x) LocalAgencyIDs.Contains(x.LocalAgencyID)).Distinct().ToList()

            If ClinicList.Count > 0 Then
                Return ClinicList.OrderBy(Function(_Item) _Item.DisplayName).ToList()
            Else
                Return New List(Of Model.Clinic)
            End If

        End Get
        Set(ByVal value As IList(Of Model.Clinic))
            ' The assigned value is not stored. Setting only raises a Clinics change so bindings
            ' re-read the derived list.
            RaisePropertyChanged("Clinics")
        End Set
    End Property

    Public Property SelectedLocals As IList(Of LocalAgency)
        Get
            ' The handler is removed before it is added again, so repeated reads keep one
            ' subscription. The DirectCast below requires a collection that implements
            ' INotifyCollectionChanged.
            If (TypeOf m_SelectedLocals Is INotifyCollectionChanged) Then
                RemoveHandler DirectCast(m_SelectedLocals, INotifyCollectionChanged).CollectionChanged, AddressOf OnLocationCollectionChanged
            End If

            AddHandler DirectCast(m_SelectedLocals, INotifyCollectionChanged).CollectionChanged, AddressOf OnLocationCollectionChanged
            Return m_SelectedLocals
        End Get
        Set(ByVal value As IList(Of LocalAgency))
            ' Detaches from the old collection before swapping, then attaches to the new one.
            ' Changes to the replaced list then no longer refresh Clinics.
            If (TypeOf m_SelectedLocals Is INotifyCollectionChanged) Then
                RemoveHandler DirectCast(m_SelectedLocals, INotifyCollectionChanged).CollectionChanged, AddressOf OnLocationCollectionChanged
            End If

            m_SelectedLocals = value

            If (TypeOf m_SelectedLocals Is INotifyCollectionChanged) Then
                RemoveHandler DirectCast(m_SelectedLocals, INotifyCollectionChanged).CollectionChanged, AddressOf OnLocationCollectionChanged
            End If

            AddHandler DirectCast(m_SelectedLocals, INotifyCollectionChanged).CollectionChanged, AddressOf OnLocationCollectionChanged

            RaisePropertyChanged("SelectedLocals", "Clinics")
        End Set
    End Property

    Public Property SelectedClinics As IList(Of Model.Clinic)
        Get
            Return m_SelectedClinics
        End Get
        Set(ByVal value As IList(Of Model.Clinic))
            m_SelectedClinics = value
            RaisePropertyChanged("SelectedClinics")
        End Set
    End Property

#Region "Page related Properties"
    Public Property IsCancelVisible As Boolean
        Get
            Return m_IsCancelVisible
        End Get
        Set(value As Boolean)
            m_IsCancelVisible = value
            RaisePropertyChanged("IsCancelVisible")
        End Set
    End Property
#End Region

#Region "Commands"

    Public ReadOnly Property ModifyUserRoleDetailsCommand As ICommand
        Get
            ' Each read builds a new RelayCommand. Whether it can execute is checked through the
            ' ModifyRoleDetails permission when the command is queried.
            Dim OnModifyUserRoleDetailsCommandRelay = New RelayCommand(AddressOf OnModifyUserRoleDetailsCommand,
                                                                           Function() SecurityManager.HasAccess(SecurityAccessType.ModifyRoleDetails, True))
            Return OnModifyUserRoleDetailsCommandRelay
        End Get
    End Property

    Public ReadOnly Property ApproveUserEducationsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnApproveUserEducationsCommand,
                                    Function() SecurityManager.HasAccess(SecurityAccessType.AppUserEducationApproval, True))
        End Get
    End Property
    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' Search, clear and cancel are disabled while the page is read only.
            Return New RelayCommand(AddressOf OnSearch, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SearchResultsDoubleClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchResultsDoubleClickCommand, AddressOf CanSearchResultsDoubleClick)
        End Get
    End Property

    Private Function CanSearchResultsDoubleClick(param As Object) As Boolean
        ' Customer service use bypasses permissions. Otherwise editable results require
        ' AppUserMaintainDetail and read-only results require AppUserView. The IIf result is an
        ' Object converted to Boolean.
        If (m_IsCustomerServiceIssue = True) Then
            Return True
        End If
        Return IIf(IsUserEditable, SecurityManager.HasAccess(SecurityAccessType.AppUserMaintainDetail, True), SecurityManager.HasAccess(SecurityAccessType.AppUserView, True))
    End Function

    'Edit User Profile Opens a users profile in a new tab only if needed
    'This command is assigned to  a button, it is mapped to open the data clicked on in the data grid
    Public ReadOnly Property EditUserProfileCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditUserProfile,
                                    Function() SecurityManager.HasAccess(SecurityAccessType.AppUserMaintainDetail, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel, Function() Not PageIsReadOnly)
        End Get
    End Property

#End Region

#Region "Command Methods"

    ''' <summary>
    ''' Refreshes the derived Clinics list whenever the selected local agencies change.
    ''' </summary>
    Public Sub OnLocationCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        RaisePropertyChanged("Clinics")
    End Sub

    ''' <summary>
    ''' The clicked item is cast with DirectCast, so a non-null argument of another type throws.
    ''' Role modification raises ModifyUserRoleDetails, and ManageUser opens SelectedPerson's
    ''' profile. In every mode, SelectedAppUser is raised afterwards when the item is present.
    ''' </summary>
    Private Sub OnSearchResultsDoubleClickCommand(ByVal obj As Object)
        Dim SelAppUser = DirectCast(obj, AppUserVM)

        If m_AppUserSearchMode = AppUserSearchMode.RoleModification Then
            RaiseEvent ModifyUserRoleDetails()
        ElseIf (m_AppUserSearchMode = AppUserSearchMode.ManageUser) Then
            NavigateToUserProfile()
        End If

        If (Not SelAppUser Is Nothing) Then
            RaiseEvent SelectedAppUser(SelAppUser)
        End If

    End Sub

    Private Sub OnEditUserProfile(ByVal Obj As Object)

        ' Profile editing applies only in ManageUser mode and needs a selected row.
        If SelectedPerson Is Nothing OrElse Not m_AppUserSearchMode = AppUserSearchMode.ManageUser Then
            Exit Sub
        End If

        NavigateToUserProfile()

    End Sub

    Private Sub NavigateToUserProfile()
        ' A non-zero family ID from the lookup opens the profile in that family's context;
        ' otherwise the profile opens without one. Either way, navigation is requested by
        ' publishing a UserProfile payload on the event aggregator.
        IsPageLoading = True

        'Check to see if this person is part of any other family
        Dim i As Integer = AppUserToFamily.GetAppUserToFamilyByAppUserID(SelectedPerson.ID)

        'If the AppUser is part of a family then open up the user profile with that family
        If i <> Nothing Then
            Dim UserFamily As New UserProfile(SelectedPerson.ID, i)
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload With {.View = "UserProfile", .ViewModel = UserFamily})
        Else 'Otherwise open up the regular user profile
            Dim User As New UserProfile(SelectedPerson.ID)
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload With {.View = "UserProfile", .ViewModel = User})
        End If

        'Clean Up
        IsPageLoading = False
    End Sub

    Private Sub OnModifyUserRoleDetailsCommand(ByVal value As Object)
        RaiseEvent ModifyUserRoleDetails()
    End Sub

    Private Sub OnApproveUserEducationsCommand(ByVal value As Object)

        ' The argument must be an AppUserVM, but the education view is built from SelectedPerson's
        ' ID rather than from the argument.
        If value Is Nothing OrElse Not (TypeOf (value) Is AppUserVM) Then
            Exit Sub
        End If

        'Get the necessary information and open the approve user education window
        Dim SelectedUserEducation As New UserEducation(SelectedPerson.ID)

        'Navigate there
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload With {.View = "UserEducation", .ViewModel = SelectedUserEducation})

    End Sub

    Public Sub OnSearch(ByVal NavigateTo)

        ' Validation errors are cleared first so IsValid reflects the current criteria. On
        ' failure, only the error summary is shown and no query runs.
        ClearAllValidationErrors()

        If (IsValid) Then
            IsPageLoading = True

            ' The search runs through StartAsynchronousTasks with the caller's argument.
            ' IsPageLoading stays set until OnThreadedSearch finishes.
            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, NavigateTo))
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub OnThreadedSearch(NavigateTo As Object)
        ' The filter is rebuilt from the current criteria and the page updated through the UI
        ' dispatcher. This means the bound properties and OnPageUpdated's collection changes are
        ' touched there.
        Shell.UIDispatcher.Invoke(Sub()
                                      PagingController.Filter = GetAppUserSearchFilter()
                                      PagingController.UpdatePage()
                                  End Sub)
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Resets text, type, role and status criteria. State, local agency and clinic selections are
    ''' left as they are.
    ''' </summary>
    Private Sub OnClear(ByVal ClearSearchobj As Object)
        'Reset to initial values
        UserID = Nothing
        IsUserIDExact = False
        LastName = Nothing
        IsLastNameExact = False
        FirstName = Nothing
        IsFirstNameExact = False
        LastName = Nothing
        IsLastNameExact = False
        EmailAddress = Nothing
        SelectedAppUserType = Nothing
        SelectedAppRole = Nothing
        ActiveUsersOnly = False
        ArchivedUsersOnly = False
        LockedUsersOnly = False
    End Sub

    Private Sub OnPageLoad(ByVal e As Object)
        ' Reruns the search only when results are already shown, refreshing them with the current
        ' criteria.
        If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
            'We already have results. Just call the OnSearch
            OnSearch(Nothing)
        End If
    End Sub

#End Region

#Region "Support Methods"

    Private Function GetPage(startRecord As Integer, recordCount As Integer, sortFields As List(Of SortDescription), filter As AppUserSearchFilter) As IEnumerable
        ' Paging position, size and sort are written into the filter the controller holds before
        ' the query. For example, the second page of 30 arrives with a startRecord and a
        ' recordCount of 30.
        filter.StartRecord = startRecord
        filter.TakeRecordCount = recordCount
        filter.SortFields = sortFields

        Return AppUser.GetUsersByCriteria(filter)
    End Function

    Private Function GetRecordCount(filter As AppUserSearchFilter) As Integer
        ' Stored in TotalRecordCount so the bound total updates, then returned to the controller.
        TotalRecordCount = AppUser.GetUserCountByCriteria(filter)
        Return TotalRecordCount
    End Function

    Public Shared Sub GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds()
        ' One fetch fills all three shared caches at once, so the state, local and clinic lists
        ' come from the same load.
        Dim t As System.Tuple(Of List(Of StateAgency), List(Of LocalAgency), List(Of Model.Clinic)) = StateAgency.GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds()
        m_StateAgencyNames = t.Item1
        m_LocalAgencyNamesAndAlternateIds = t.Item2
        m_ClinicNamesAndAlternateIds = t.Item3
    End Sub

    Private Function GetAppUserSearchFilter() As AppUserSearchFilter
        Dim SearchFilter = New AppUserSearchFilter
        Dim AppUserTypeIDs As New List(Of Integer)

        ' Every user type this instance offers is sent as manageable, not just the selected one.
        ' The selected type is sent separately below.
        If UserTypes.Count > 0 Then
            AppUserTypeIDs.AddRange((UserTypes.Select(Function(x) x.ID)).ToList())
        End If

        With SearchFilter
            .ActiveUsersOnly = ActiveUsersOnly
            .ArchivedUsersOnly = ArchivedUsersOnly
            .EmailAddress = EmailAddress
            .FirstName = FirstName
            .IsFirstNameExact = IsFirstNameExact
            .IsLastNameExact = IsLastNameExact
            .LastName = LastName
            .IsUserIDExact = IsUserIDExact
            .UserID = UserID
            If (SelectedAppUserType IsNot Nothing) Then
                .SelectedAppUserTypeID = SelectedAppUserType.ID
            End If
            If (SelectedAppRole IsNot Nothing) Then
                .SelectedAppRoleID = SelectedAppRole.ID
            End If
            .ManageableAppUserTypeIDs = AppUserTypeIDs
            .LockedUsersOnly = LockedUsersOnly
            .GetStateUsers = StatesEnabled
            .GetClinicUsers = ClinicsEnabled
            .GetLocalAgencyUsers = LocalsEnabled
            ' Location parts apply only when their toggle is on. With LocalsEnabled True and
            ' locals 5 and 9 selected, SelectedLocalAgencyIds is {5, 9}. With ClinicsEnabled
            ' False, SelectedClinicIds is Nothing, and a disabled state filter sends ID 0.
            .SelectedStateAgencyId = If(StatesEnabled, AppUser.SelectedStateAgency.ID, 0)
            .SelectedLocalAgencyIds = If(LocalsEnabled, SelectedLocals.Select(Function(_LocalAgency) _LocalAgency.ID).ToList(), Nothing)
            .SelectedClinicIds = If(ClinicsEnabled, SelectedClinics.Select(Function(_Clinic) _Clinic.ID).ToList(), Nothing)
        End With

        Return SearchFilter
    End Function

    Private Sub OnPageUpdated(page As IEnumerable)
        ' A page that is not a List(Of AppUser) casts to Nothing and is handled as no results.
        m_ModelSearchResults = TryCast(page, List(Of AppUser))
        If (m_ModelSearchResults IsNot Nothing) AndAlso (m_ModelSearchResults.Count > 0) Then
            ' Role modification loads role assignments and approvals for the configured clinic or
            ' local agency, then drops archived users. This happens after paging, so a page of 30
            ' holding 4 archived users shows 26 rows.
            If (m_AppUserSearchMode = AppUserSearchMode.RoleModification) Then
                If (m_IsInClinicMode) Then

                    'Get app role information
                    Dim AppUserAppRoleClinics As List(Of AppUserAppRoleClinic) = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(m_ClinicID)
                    Dim AppUserAppRoleClinicApprovals As List(Of AppUserAppRoleClinicApproval) = AppUserAppRoleClinicApproval.GetAppUserAppRoleClinicApprovalsByClinic(m_ClinicID)

                    SearchResults = New ObservableCollection(Of AppUserVM)((From _Item In m_ModelSearchResults Where _Item.IsArchived = False Select New AppUserVM(_Item, AppUserAppRoleClinics, AppUserAppRoleClinicApprovals)))
                Else

                    'Get app role information
                    Dim AppUserAppRoleClinics As List(Of AppUserAppRoleClinic) = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByLocalAgency(m_LocalAgencyID)
                    Dim AppUserAppRoleClinicApprovals As List(Of AppUserAppRoleClinicApproval) = AppUserAppRoleClinicApproval.GetAppUserAppRoleClinicApprovalsByLocalAgency(m_LocalAgencyID)
                    SearchResults = New ObservableCollection(Of AppUserVM)((From _Item In m_ModelSearchResults Where _Item.IsArchived = False Select New AppUserVM(_Item, AppUserAppRoleClinics, AppUserAppRoleClinicApprovals)))
                End If
            Else
                ' Other modes show every row, archived ones included, without role data.
                SearchResults = New ObservableCollection(Of AppUserVM)(From _Item In m_ModelSearchResults Select New AppUserVM(_Item))
            End If

            ' The first row becomes the selection. If every row was filtered out, SelectedPerson
            ' keeps its earlier value.
            If SearchResults.Count > 0 Then
                SelectedPerson = SearchResults(0)
            End If
        Else
            ' An empty or missing page clears the results and posts the no-results status message.
            SearchResults = New ObservableCollection(Of AppUserVM)
            PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If

        RaisePropertyChanged("SearchResults")
    End Sub

#End Region

End Class
