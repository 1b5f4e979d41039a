' Drives a staff search page that finds people and opens a role-assignment popup for either one
' clinic or one local agency. The constructor that is called picks the mode, gives the embedded
' AppUserSearch the location ID and the state's agencies, and keeps the location's staff FTE rows.
' A search click runs validation to show or hide the error summary. Choosing to modify a person
' builds a UserRoleAssociation popup, and that popup's refresh event rebuilds the local staff rows
' and the person's search-result flag. Cancel refreshes the owning details view model and
' publishes a navigation event back to its screen.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports Tormevo.Model.Model
Imports Tormevo.Model.AppUser
Imports System.Windows.Input


Public Class ClinicWICStaffSearch
    Inherits ViewModelBase


#Region "Properties"
    ''' <summary>
    ''' Embedded search; its validation errors are merged into this page's, and its events drive
    ''' SearchClicked and OnModifyUserRoleDetails.
    ''' </summary>
    Private m_AppUserSearch As AppUserSearch

    Private m_UserRoleAssociation As UserRoleAssociation
    Private m_ClinicID As Integer
    Private m_ClinicName As String
    ''' <summary>
    ''' Staff role rows for the location, taken from the details view model at construction and
    ''' rebuilt by RefreshLocationStaffFTE.
    ''' </summary>
    Private m_LocationStaffFTE As ObservableCollection(Of AppUserAppRoleClinicVM)
    Private m_ClinicDetailsVM As CreateAndMaintainClinic
    ''' <summary>
    ''' True only after the clinic constructor; it chooses the ID, permission code and navigation
    ''' target used later.
    ''' </summary>
    Private m_IsInClinicMode As Boolean

    Private m_LocalAgencyDetailsVM As LocalAgencyDetails
    Private m_LocalAgencyID As Integer
    Private m_LocalAgencyName As String

    Public Property AppUserSearch() As AppUserSearch
        Get
            Return m_AppUserSearch
        End Get
        Set(value As AppUserSearch)
            m_AppUserSearch = value
        End Set
    End Property

    ''' <summary>
    ''' Appends the search's errors to the base errors so one summary shows both; it needs
    ''' AppUserSearch to be set, which every constructor does.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim ValErrors = MyBase.ValidationErrors
            ValErrors = ValErrors.Concat(Me.AppUserSearch.ValidationErrors)
            Return ValErrors
        End Get
    End Property
#End Region

#Region "Commands"

    Public ReadOnly Property PageLoadCommand() As ICommand
        Get
            ' A new command instance is built on every read.
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

    ''' <summary>
    ''' The page is always editable: the getter returns False, and the setter stores False whatever
    ''' value is passed while still raising the change notice.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    Public Property UserRoleAssociation As UserRoleAssociation
        Get
            Return m_UserRoleAssociation
        End Get
        Set(value As UserRoleAssociation)
            m_UserRoleAssociation = value
            RaisePropertyChanged("UserRoleAssociation")
        End Set
    End Property

#End Region

#Region "Public"
    ''' <summary>
    ''' This constructor only wires the search click: it loads no agencies, adds no modify handler,
    ''' creates no MessageBoxVM and leaves clinic mode False.
    ''' </summary>
    Public Sub New()
        m_AppUserSearch = New AppUserSearch
        AddHandler m_AppUserSearch.OnSearchClicked, AddressOf SearchClicked
        ListenforErrorChanges = True
    End Sub

    Public Sub New(ClinicDetailsVM As CreateAndMaintainClinic)
        m_ClinicDetailsVM = ClinicDetailsVM
        m_ClinicID = ClinicDetailsVM.ID
        m_ClinicName = ClinicDetailsVM.ClinicName
        ' Clinic mode passes the clinic ID, with Nothing for the agency ID; the agency constructor
        ' passes the reverse.
        m_AppUserSearch = New AppUserSearch(m_ClinicID, Nothing, True, AppUserSearchMode.RoleModification)
        ' Initialize must run after the search is created, because it fills the search's agency
        ' list and attaches handlers to it.
        Initialize()
        m_LocationStaffFTE = ClinicDetailsVM.ClinicStaffFTE

        m_IsInClinicMode = True
    End Sub

    Public Sub New(LocalAgencyDetailsVM As LocalAgencyDetails)
        m_LocalAgencyDetailsVM = LocalAgencyDetailsVM
        m_LocalAgencyID = LocalAgencyDetailsVM.ID
        m_LocalAgencyName = LocalAgencyDetailsVM.LocalAgencyName
        m_AppUserSearch = New AppUserSearch(Nothing, m_LocalAgencyID, False, AppUserSearchMode.RoleModification)
        Initialize()
        m_LocationStaffFTE = LocalAgencyDetailsVM.LocalAgencyStaffFTE

        m_IsInClinicMode = False
    End Sub

    Private Sub Initialize()

        ' Loads the agencies of the currently selected state agency into the search's list.
        For Each locAgency In Tormevo.Model.Clinic.GetAgenciesForState(AppUser.SelectedStateAgency.ID)
            m_AppUserSearch.LocalAgencies.Add(locAgency)
        Next

        AddHandler m_AppUserSearch.OnSearchClicked, AddressOf SearchClicked
        AddHandler m_AppUserSearch.ModifyUserRoleDetails, AddressOf OnModifyUserRoleDetails
        ListenforErrorChanges = True
        Me.MessageBoxVM = New MessageBoxVM
    End Sub

    ''' <summary>
    ''' Clears this page's errors first, so only errors from the current check remain.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()
        AppUserSearch.CheckPreSaveValidation()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub SearchClicked()
        CheckPreSaveValidation()
        ' Both this page and the search must be valid before the summary is hidden.
        If (IsValid) AndAlso AppUserSearch.IsValid Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnPageLoad(e As Object)
        ' Re-runs the search only when earlier results exist, so returning to the page refreshes
        ' them; empty or Nothing results leave the page as it is.
        If Not m_AppUserSearch.SearchResults Is Nothing AndAlso m_AppUserSearch.SearchResults.Count > 0 Then
            m_AppUserSearch.OnSearch(Nothing)
        End If
    End Sub

    Private Sub OnModifyUserRoleDetails()

        ' Does nothing if no person is selected.
        If m_AppUserSearch.SelectedPerson IsNot Nothing Then
            If m_IsInClinicMode Then
                Me.UserRoleAssociation = New UserRoleAssociation(m_AppUserSearch.SelectedPerson, m_ClinicID, Nothing, m_ClinicName, m_LocationStaffFTE, True, True)
                Me.UserRoleAssociation.AppPermissionCode = AppPermissions.CreateAndMaintainClinic
            Else
                Me.UserRoleAssociation = New UserRoleAssociation(m_AppUserSearch.SelectedPerson, Nothing, m_LocalAgencyID, m_LocalAgencyName, m_LocationStaffFTE, False, True)
                Me.UserRoleAssociation.AppPermissionCode = AppPermissions.CreateAndMaintainLocalAgency
            End If
            ' Removing the handler before adding it keeps RefreshLocationStaffFTE subscribed only
            ' once.
            RemoveHandler Me.UserRoleAssociation.RefreshUserSearchStaffFTEList, AddressOf RefreshLocationStaffFTE
            AddHandler Me.UserRoleAssociation.RefreshUserSearchStaffFTEList, AddressOf RefreshLocationStaffFTE
            ' The popup shares this page's message box.
            Me.UserRoleAssociation.MessageBoxVM = MessageBoxVM
            Me.UserRoleAssociation.ShowPopup = True
        End If
    End Sub

    Private Sub RefreshLocationStaffFTE(UserID As Integer, AssignedRoles As ObservableCollection(Of AppUserAppRoleClinicVM))
        ' Resync AppUserAppRoleClinicVM role grid data with the current list of selected roles from the role popup selection.
        ' The user object instance in these selected roles is a new one to make the remaining popup changes ready for save,
        ' To properly refresh the data grid view, we need to take these roles and use the original user object instance 
        ' so the UI properly refreshes these displayed user's total assigned staff FTE properties, etc.

        'Step 1. Filter out the saved user role grid records that belong to the target user
        m_LocationStaffFTE = New ObservableCollection(Of AppUserAppRoleClinicVM)(m_LocationStaffFTE.Where(Function(x) x.AppUserID <> UserID))
        ' Stays False unless at least one role is added below, so it records whether the user
        ' still holds any role at this location.
        Dim IsAdded As Boolean

        If (AssignedRoles IsNot Nothing AndAlso AssignedRoles.Count > 0) Then

            'Step 2: Assign each of the new selected roles into this target user's original data grid record
            For Each approle As AppUserAppRoleClinicVM In AssignedRoles
                ' Each role row has either a direct assignment or an approval record; the user
                ' model is set on the direct assignment when it exists, otherwise on the approval
                ' record.
                If (approle.AppUserAppRoleClinic IsNot Nothing) Then
                    approle.AppUserAppRoleClinic.AppUser = UserRoleAssociation.AppUserVM.AppUserModel
                Else
                    approle.AppUserAppRoleClinicApproval.AppUser = UserRoleAssociation.AppUserVM.AppUserModel
                End If
                ' Rows are added back with the user model set above, so the grid's totals for that
                ' user are read from one object.
                m_LocationStaffFTE.Add(approle)
                IsAdded = True
            Next
        End If

        ' Example: if user 7 ends with no roles, their rows were removed above, IsAdded stays
        ' False, and user 7's search result is marked as not an existing user; with one or more
        ' roles, it is marked True.
        If Not m_AppUserSearch.SearchResults Is Nothing AndAlso m_AppUserSearch.SearchResults.Count > 0 Then
            Dim userVM = m_AppUserSearch.SearchResults.Where(Function(x) x.ID = UserID).FirstOrDefault
            If Not userVM Is Nothing Then
                userVM.IsExistingClinicUser = IsAdded
            End If
        End If

    End Sub

    Private Sub OnCancel(Param As Object)
        If m_IsInClinicMode Then
            ' The owner's staff list is refreshed before navigating back, so the returning screen
            ' shows the changes.
            m_ClinicDetailsVM.OnRefreshAllClinicStaffFTEList()
            ' Navigation goes through a published event naming the target view and handing back
            ' the same details view model.
            Dim ModuleNavBack = EventAggregatorservice.EventService().GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateEvent)()
            Dim ModuleNavParam = New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload With {
                .View = "CreateAndMaintainClinic",
                .ViewModel = m_ClinicDetailsVM
            }
            ModuleNavBack.Publish(ModuleNavParam)
        Else
            m_LocalAgencyDetailsVM.OnRefreshAllLocalAgencyStaffFTEList()
            Dim ModuleNavBack = EventAggregatorservice.EventService().GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateEvent)()
            Dim ModuleNavParam = New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload With {
                .View = "CreateAndMaintainLocalAgency",
                .ViewModel = m_LocalAgencyDetailsVM
            }
            ModuleNavBack.Publish(ModuleNavParam)
        End If
    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


#End Region


End Class
