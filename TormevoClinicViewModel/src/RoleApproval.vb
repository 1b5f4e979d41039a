' Backs a screen for finding pending user-role-clinic approval requests and then approving or
' denying the ones the user ticks. Search criteria (user name fields, roles, locals, clinics) are
' kept on a Tormevo.Model.RoleApproval instance, and the clinic choices are derived from the
' selected locals. A search runs through StartAsynchronousTasks and swaps in a new
' PendingApprovals collection on the UI dispatcher. Approve goes through a confirmation popup
' before the model is called and the list is searched again. Deny hands the selected active-role
' items to a RoleApprovalDenial child view model, and its ItemsDenied event triggers a new search.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Model
Imports Tormevo.Model.ContextManager
Imports Tormevo.Clinic.ViewModel.ReferanceItems
Imports Tormevo.Clinic.ViewModel.Events

Public Class RoleApproval
    Inherits ViewModelBase

#Region "Fields"
    ''' <summary>
    ''' Holds the search criteria and lookup lists; the UserID, name, Exact*, Roles and Locals
    ''' properties read and write straight through to it.
    ''' </summary>
    Private m_RoleApprovalModel As New Tormevo.Model.RoleApproval
    Private m_UserRoleAssociation As UserRoleAssociation
    Private m_ClinicID As Integer
    Private m_ClinicName As String
    Private m_ClinicStaffFTE As ObservableCollection(Of AppUserAppRoleClinicVM)
    Private m_ClinicDetailsVM As CreateAndMaintainClinic
    Private m_SyncSelectedLocalsAndClinics As TwoListSynchronizer

    ''' <summary>
    ''' The three *Enabled flags decide which filters OnThreadedSearch sends. Locals and clinics
    ''' start on, and states start off.
    ''' </summary>
    Private m_StatesEnabled As Boolean = False
    Private m_LocalsEnabled As Boolean = True
    Private m_ClinicsEnabled As Boolean = True
    ''' <summary>
    ''' Starts as an observable collection so the SelectedLocals getter can attach
    ''' OnLocationCollectionChanged before anything is assigned.
    ''' </summary>
    Private m_SelectedLocals As IList(Of LocalAgency) = _
        New Framework.ThreadSafeObservableCollection(Of LocalAgency)

    Private m_SelectedClinics As IList(Of Model.Clinic) = _
        New Framework.ThreadSafeObservableCollection(Of Model.Clinic)

    Private m_SelectedRoles As IList(Of AppRole) = _
        New Framework.ThreadSafeObservableCollection(Of AppRole)

    ''' <summary>
    ''' Created with the view model so both constructors can subscribe to its ItemsDenied event.
    ''' </summary>
    Private m_RoleApprovalDenialVM As New RoleApprovalDenial
    ''' <summary>
    ''' Stays Nothing until a search or the task constructor fills it. The PendingApprovals getter
    ''' covers that case.
    ''' </summary>
    Private m_PendingApprovals As IList(Of ObjectWrapper(Of AppUserAppRoleClinicApproval))

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor: the list stays empty until OnSearch runs.
    ''' </summary>
    Public Sub New()
        MessageBoxVM = New MessageBoxVM
        AddHandler m_RoleApprovalDenialVM.ItemsDenied, AddressOf OnItemsDenied
        ListenforErrorChanges = True
        HelpLink = Help.Approve_Roles
    End Sub

    ''' <summary>
    ''' Opens the screen for a single workflow task. The approval named by the task's ID is loaded
    ''' and shown as a one-item pending list, with no search. Reading .Value on the nullable ID
    ''' throws if the task carries no approval ID.
    ''' </summary>
    Public Sub New(Task As Model.WICTask)
        MessageBoxVM = New MessageBoxVM
        HelpLink = Help.Approve_Roles
        AddHandler m_RoleApprovalDenialVM.ItemsDenied, AddressOf OnItemsDenied
        ListenforErrorChanges = True

        Dim Approval As AppUserAppRoleClinicApproval = m_RoleApprovalModel.GetApprovalByID(Task.AppUserAppRoleClinicApprovalID.Value)
        Dim approvals As IList(Of AppUserAppRoleClinicApproval) = New List(Of AppUserAppRoleClinicApproval)
        approvals.Add(Approval)
        ' Going through the property setter also raises ButtonEnabled, so the action buttons
        ' reflect the preloaded item.
        Me.PendingApprovals = New WrappedThreadSafeObservableCollection(Of AppUserAppRoleClinicApproval)(approvals)
    End Sub
#End Region

#Region "Properties"
    Public Property UserID As String
        Get
            Return m_RoleApprovalModel.UserID
        End Get
        Set(value As String)
            m_RoleApprovalModel.UserID = value
            RaisePropertyChanged("UserID")
        End Set
    End Property

    Public Property ExactUserID As Boolean
        Get
            Return m_RoleApprovalModel.ExactUserID
        End Get
        Set(value As Boolean)
            m_RoleApprovalModel.ExactUserID = value
            RaisePropertyChanged("ExactUserID")
        End Set
    End Property

    Public Property FirstName As String
        Get
            Return m_RoleApprovalModel.FirstName
        End Get
        Set(value As String)
            m_RoleApprovalModel.FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property ExactFirstName As Boolean
        Get
            Return m_RoleApprovalModel.ExactFirstName
        End Get
        Set(value As Boolean)
            m_RoleApprovalModel.ExactFirstName = value
            RaisePropertyChanged("ExactFirstName")
        End Set
    End Property

    Public Property LastName As String
        Get
            Return m_RoleApprovalModel.LastName
        End Get
        Set(value As String)
            m_RoleApprovalModel.LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Public Property ExactLastName As Boolean
        Get
            Return m_RoleApprovalModel.ExactLastName
        End Get
        Set(value As Boolean)
            m_RoleApprovalModel.ExactLastName = value
            RaisePropertyChanged("ExactLastName")
        End Set
    End Property

    Public Property Roles As IList(Of AppRole)
        Get
            Return m_RoleApprovalModel.Roles
        End Get
        Set(value As IList(Of AppRole))
            m_RoleApprovalModel.Roles = value
            RaisePropertyChanged("Roles")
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

    Public Property Locals As IList(Of LocalAgency)
        Get
            Return m_RoleApprovalModel.Locals
        End Get
        Set(value As IList(Of LocalAgency))
            ' Stores a new list built from the value through ToList rather than the caller's
            ' instance.
            m_RoleApprovalModel.Locals = value.ToList
            RaisePropertyChanged("Locals")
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

    ''' <summary>
    ''' Derived list: every clinic of every selected local, passed through Distinct (default
    ''' equality for the clinic type) and sorted by DisplayName. For example, locals L1 {A, B} and
    ''' L2 {B, C} give A, B, C, with B appearing once if it is the same instance in both. The result
    ''' is rebuilt on every read, so it is never stored.
    ''' </summary>
    Public Property Clinics As IList(Of Model.Clinic)
        Get
            Return SelectedLocals.SelectMany(Function(_Locals As LocalAgency) _Locals.Clinics).Distinct.OrderBy(Function(_Item) _Item.DisplayName).ToList()

        End Get
        Set(value As IList(Of Model.Clinic))
            RaisePropertyChanged("Clinics")
        End Set
    End Property

    ''' <summary>
    ''' Every read reattaches OnLocationCollectionChanged to the current collection. Because the
    ''' handler is removed first, repeated reads leave one subscription, not one per read.
    ''' </summary>
    Public Property SelectedLocals As IList(Of LocalAgency)
        Get

            'Stop listening if you know that the collection is already an observable collection
            'i.e. trying to avoid memory leaks
            Dim currentSelectedNotifyCollection = TryCast(m_SelectedLocals, INotifyCollectionChanged)
            If currentSelectedNotifyCollection IsNot Nothing Then
                RemoveHandler currentSelectedNotifyCollection.CollectionChanged, AddressOf OnLocationCollectionChanged
            End If

            'Listen for changes in the selected locals
            AddHandler currentSelectedNotifyCollection.CollectionChanged, AddressOf OnLocationCollectionChanged

            Return m_SelectedLocals


        End Get
        Set(value As IList(Of LocalAgency))

            'Stop listening if you know that the collection is already an observable collection
            'i.e. trying to avoid memory leaks
            Dim currentSelectedNotifyCollection = TryCast(m_SelectedLocals, INotifyCollectionChanged)
            If currentSelectedNotifyCollection IsNot Nothing Then
                RemoveHandler currentSelectedNotifyCollection.CollectionChanged, AddressOf OnLocationCollectionChanged
            End If

            'Update the selection and notify that the selection changed
            m_SelectedLocals = value

            'Listen for changes in the selected locals
            Dim newSelectedNotifyCollection = TryCast(m_SelectedLocals, INotifyCollectionChanged)
            If newSelectedNotifyCollection IsNot Nothing Then
                ' Removing before adding makes sure the new collection ends up with exactly one
                ' subscription, even if it was already hooked through the getter.
                RemoveHandler newSelectedNotifyCollection.CollectionChanged, AddressOf OnLocationCollectionChanged
            End If
            AddHandler newSelectedNotifyCollection.CollectionChanged, AddressOf OnLocationCollectionChanged

            ' Clinics is raised together with SelectedLocals because the clinic list is computed
            ' from the selected locals.
            RaisePropertyChanged("SelectedLocals", "Clinics")
        End Set
    End Property

    Public Property SelectedClinics As IList(Of Model.Clinic)
        Get
            Return m_SelectedClinics
        End Get
        Set(value As IList(Of Model.Clinic))
            m_SelectedClinics = value
            RaisePropertyChanged("SelectedClinics")
        End Set
    End Property

    Public Property SelectedRoles As IList(Of AppRole)
        Get
            Return m_SelectedRoles
        End Get
        Set(value As IList(Of AppRole))
            m_SelectedRoles = value
            RaisePropertyChanged("SelectedRoles")
        End Set
    End Property

    ''' <summary>
    ''' Proxies the IsActive flag of the denial child view model, which controls whether the denial
    ''' screen is shown.
    ''' </summary>
    Public Property ShowRoleApprovalDenial As Boolean
        Get
            Return RoleApprovalDenialVM.IsActive
        End Get
        Set(value As Boolean)
            RoleApprovalDenialVM.IsActive = value
            RaisePropertyChanged("ShowRoleApprovalDenial")
        End Set
    End Property

    Public Property RoleApprovalDenialVM As RoleApprovalDenial
        Get
            Return m_RoleApprovalDenialVM
        End Get
        Set(value As RoleApprovalDenial)
            m_RoleApprovalDenialVM = value
            RaisePropertyChanged("RoleApprovalDenialVM")
        End Set
    End Property

    Public Property PendingApprovals As IList(Of ObjectWrapper(Of AppUserAppRoleClinicApproval))
        Get
            ' With no stored list, each read returns a fresh empty collection. Callers such as
            ' ButtonEnabled and GetSelectedPendingApprovals then see zero items instead of
            ' Nothing.
            If m_PendingApprovals Is Nothing Then
                Return New WrappedThreadSafeObservableCollection(Of AppUserAppRoleClinicApproval)
            End If
            Return m_PendingApprovals
        End Get
        Set(value As IList(Of ObjectWrapper(Of AppUserAppRoleClinicApproval)))
            m_PendingApprovals = value
            ' ButtonEnabled is raised here because it depends on the item count of this list.
            RaisePropertyChanged("PendingApprovals", "ButtonEnabled")
        End Set
    End Property

    ''' <summary>
    ''' True only when the pending list has at least one row.
    ''' </summary>
    Public ReadOnly Property ButtonEnabled As Boolean
        Get
            Return CBool(IIf(Me.PendingApprovals.Count > 0, True, False))
        End Get
    End Property

    Public Sub OnMsgboxButtonPressed(e As MessageBoxButtonPressedEventArgs)
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read builds a new RelayCommand. Its CanExecute asks SecurityManager for access to the
    ''' UserDetailLimitedAdd action, and the same check guards every select/deselect and search
    ''' command below.
    ''' </summary>
    Public ReadOnly Property SelectAllRolesCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectAllRolesActivated,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    Public ReadOnly Property DeselectAllRolesCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeSelectAllRolesActivated,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    ''' <summary>
    ''' Adds every role in the model's Roles list to the selection through AddUniqueItem.
    ''' </summary>
    Protected Overridable Sub OnSelectAllRolesActivated(Value As Object)
        For Each Role In Roles
            SelectedRoles.AddUniqueItem(Role)
        Next
    End Sub

    ''' <summary>
    ''' Matches selected roles by ID rather than by reference, so a selected instance that differs
    ''' from the one in Roles but has the same ID is still removed.
    ''' </summary>
    Protected Overridable Sub OnDeSelectAllRolesActivated(Value As Object)
        For Each Role In Roles
            Dim FoundRole = SelectedRoles.Where(Function(_Role) _Role.ID = Role.ID).FirstOrDefault
            If FoundRole IsNot Nothing Then
                SelectedRoles.Remove(FoundRole)
            End If
        Next
    End Sub

    Public ReadOnly Property SelectAllLocalsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectAllLocalsActivated,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    Public ReadOnly Property DeSelectAllLocalsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeSelectAllLocalsActivated,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    ''' <summary>
    ''' Each local added raises CollectionChanged on the selection. OnLocationCollectionChanged then
    ''' sends a Clinics notification once per item.
    ''' </summary>
    Protected Overridable Sub OnSelectAllLocalsActivated(Value As Object)
        For Each Location In Locals
            SelectedLocals.AddUniqueItem(Location)
        Next
    End Sub

    ''' <summary>
    ''' Removes by ID match, the same way role deselection works. Each removal also refreshes
    ''' Clinics through the collection handler.
    ''' </summary>
    Protected Overridable Sub OnDeSelectAllLocalsActivated(Value As Object)
        For Each Location In Locals
            Dim FoundLocation As LocalAgency = SelectedLocals.Where(Function(_Agency) _Agency.ID = Location.ID).FirstOrDefault()
            If FoundLocation IsNot Nothing Then
                SelectedLocals.Remove(FoundLocation)
            End If
        Next
    End Sub

    Public ReadOnly Property SelectAllClinicsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectAllClinicsActivated,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    Public ReadOnly Property DeSelectAllClinicsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeSelectAllClinicsActivated,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    ''' <summary>
    ''' Clinics is recomputed from the selected locals when read here, so only clinics under the
    ''' currently selected locals get selected.
    ''' </summary>
    Protected Overridable Sub OnSelectAllClinicsActivated(Value As Object)
        For Each ClinicItem In Clinics
            SelectedClinics.AddUniqueItem(ClinicItem)
        Next
    End Sub

    ''' <summary>
    ''' Leaves selected clinics alone if they no longer belong to any selected local, because only
    ''' clinics in the current derived list are checked.
    ''' </summary>
    Protected Overridable Sub OnDeSelectAllClinicsActivated(Value As Object)
        For Each ClinicItem In Clinics
            Dim FoundClinic = SelectedClinics.Where(Function(_Clinic) _Clinic.ID = ClinicItem.ID).FirstOrDefault
            If FoundClinic IsNot Nothing Then
                SelectedClinics.Remove(FoundClinic)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cancel and Clear have no CanExecute predicate, so they are always enabled.
    ''' </summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch,
                                    Function(x) SecurityManager.HasAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearActivated)
        End Get
    End Property

    ''' <summary>
    ''' Approve and Deny require update access (HasUpdateAccess) rather than the read-level
    ''' HasAccess used for searching and selection.
    ''' </summary>
    Public ReadOnly Property ApproveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnApproveActivated,
                                    Function(x) SecurityManager.HasUpdateAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

    Public ReadOnly Property DenyCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDenyActivated,
                                    Function(x) SecurityManager.HasUpdateAccess(SecurityActions.UserDetailLimitedAdd, True))
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Fails only when a non-empty pending list has no ticked rows. For example, 3 rows with 0
    ''' selected add one NoRoleSelected error against PendingApprovals, show the summary and return
    ''' False. An empty or missing list always passes.
    ''' </summary>
    Private Function Validate() As Boolean
        ClearAllValidationErrors()
        Dim ErrorCount As Integer = 0

        'Check to see if any approvals are selected for denial
        If m_PendingApprovals IsNot Nothing AndAlso m_PendingApprovals.Count > 0 Then
            If GetSelectedPendingApprovals().Count = 0 Then
                ErrorCount += 1
                AddValidationError(NameOf(PendingApprovals), StringTable.RoleMaintenance.RoleApprovalMessages.ValidationErrorMessages.NoRoleSelected, MessageType.Erratum)
            End If
        End If

        IsValidationErrorSummaryVisible = ErrorCount > 0
        Return (ErrorCount = 0)
    End Function

    ''' <summary>
    ''' Subscribed to the SelectedLocals collection. A change to the selected locals makes bound
    ''' views read the derived Clinics list again.
    ''' </summary>
    Public Sub OnLocationCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

        'When our selected locations change, notify our clinics list to update
        'The clinics list is dependent on the locations in the selected locations.
        RaisePropertyChanged("Clinics")
    End Sub

    ''' <summary>
    ''' Attached just before the approval confirmation popup opens. Only Ok runs ApproveRoles, and
    ''' the handler detaches after any button, so one confirmation causes at most one approval.
    ''' </summary>
    Public Sub OnMessageBoxButtonPressed(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Ok Then
            ApproveRoles()
        End If
        RemoveHandler MessageBoxVM.AButtonPressed, AddressOf OnMessageBoxButtonPressed
    End Sub

    ''' <summary>
    ''' The pre-save check here only clears existing validation errors and adds none.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()
    End Sub

    ''' <summary>
    ''' Unwraps the rows whose Selected flag is set. The result is a new list, so later changes to
    ''' PendingApprovals do not affect it.
    ''' </summary>
    Private Function GetSelectedPendingApprovals() As IList(Of AppUserAppRoleClinicApproval)
        Return PendingApprovals.Where(Function(_Approvals) _Approvals.Selected) _
            .Select(Function(_Items) _Items.WrappedObject) _
            .ToList
    End Function


    ''' <summary>
    ''' Splits the selection by AppRole.IsActive. Active items go to the denial screen, and inactive
    ''' ones are only listed by name in the status message.
    ''' </summary>
    Private Sub OnDenyActivated(Value As Object)

        If Not Validate() Then
            Exit Sub
        End If

        Dim ActiveList As IList(Of AppUserAppRoleClinicApproval) = GetSelectedPendingApprovals().Where(Function(Item) Item.AppRole.IsActive).ToList

        'display denial screen
        m_RoleApprovalDenialVM.MessageBoxVM = MessageBoxVM
        ' The denial child shares this screen's MessageBoxVM and receives only active-role items.
        m_RoleApprovalDenialVM.DeniedItems = ActiveList

        Dim InActiveList As IList(Of AppUserAppRoleClinicApproval) = GetSelectedPendingApprovals().Where(Function(Item) Not Item.AppRole.IsActive).ToList

        Dim NameList As New StringBuilder
        For Each rcList In InActiveList
            If NameList.ToString.Length > 0 Then
                NameList.Append(" , ")
            End If
            NameList.Append(rcList.AppRole.Name)
        Next

        ' Format arguments are approved count, denied count and inactive role names. For example,
        ' ticking A (active), B and C (inactive) gives "0", "1", "B , C".
        PostStatusMessage(String.Format(StringTable.RoleMaintenance.RoleApprovalMessages.InformationalMessages.AfterApproveDenyClick, "0", ActiveList.Count.ToString, NameList.ToString))

        ' The denial screen opens only when at least one active-role item was selected. Its dirty
        ' flag is reset so it starts unchanged.
        If m_RoleApprovalDenialVM.DeniedItems.Count > 0 Then
            ShowRoleApprovalDenial = True
            m_RoleApprovalDenialVM.PageIsDirty = False
        End If
    End Sub

    Private Sub OnApproveActivated(Value As Object)

        'Are there any errors?
        If Not Validate() Then
            Exit Sub
        End If

        'Are there any selected objects
        If GetSelectedPendingApprovals().Count = 0 Then
            Exit Sub
        End If

        'Go ahead and Make permanent the selected pending approvals
        MessageBoxVM.UseButtonOk = True
        MessageBoxVM.UseButtonCancel = True
        MessageBoxVM.MessageBoxTitle = "Approve Roles"
        MessageBoxVM.MessageText = StringTable.RoleMaintenance.RoleApprovalMessages.InformationalMessages.ConformationPrompt
        ' The handler is attached before ShowPopup so the button press cannot be missed.
        ' OnMessageBoxButtonPressed removes it again.
        AddHandler MessageBoxVM.AButtonPressed, AddressOf OnMessageBoxButtonPressed
        MessageBoxVM.ShowPopup = True

    End Sub

    ''' <summary>
    ''' Both selection lists are taken before the refresh, since OnSearch replaces PendingApprovals
    ''' and the ticked rows with it.
    ''' </summary>
    Private Sub ApproveRoles()
        Dim InActiveList As IList(Of AppUserAppRoleClinicApproval) = GetSelectedPendingApprovals().Where(Function(Item) Not Item.AppRole.IsActive).ToList

        Dim ApproveList As IList(Of AppUserAppRoleClinicApproval) = GetSelectedPendingApprovals().Where(Function(Item) Item.AppRole.IsActive).ToList

        ' Only approvals whose role is active reach the model. Inactive ones are skipped and
        ' reported by name below.
        m_RoleApprovalModel.ApproveRoles(ApproveList)

        'Update the view to reflect the new list
        OnSearch(True)

        Dim NameList As New StringBuilder
        For Each rcList In InActiveList
            If NameList.ToString.Length > 0 Then
                NameList.Append(" , ")
            End If
            NameList.Append(rcList.AppRole.Name)
        Next

        ' Mirrors the deny message with the counts swapped: approved count first, "0" denied, then
        ' the inactive role names joined with " , ".
        PostStatusMessage(String.Format(StringTable.RoleMaintenance.RoleApprovalMessages.InformationalMessages.AfterApproveDenyClick, ApproveList.Count.ToString, "0", NameList.ToString))

    End Sub

    ''' <summary>
    ''' Clearing SelectedLocals triggers OnLocationCollectionChanged, so the clinic list empties
    ''' along with the selection.
    ''' </summary>
    Protected Overridable Sub OnClearActivated(Value As Object)
        SelectedLocals.Clear()
        SelectedClinics.Clear()
        SelectedRoles.Clear()

        ' The text filters go through the properties, so each reset reaches the model and raises
        ' its own notification.
        UserID = String.Empty
        FirstName = String.Empty
        LastName = String.Empty

        ExactUserID = False
        ExactFirstName = False
        ExactLastName = False
        PendingApprovals.Clear()
    End Sub

    ''' <summary>
    ''' Asks the model to reload its location lists, then raises Locals and Clinics so both the
    ''' local list and the derived clinic list rebind.
    ''' </summary>
    Public Sub UpdateLocationSources()
        m_RoleApprovalModel.UpdateLocatonLists()
        RaisePropertyChanged("Locals", "Clinics")
    End Sub

    ''' <summary>
    ''' Wired to the denial child's ItemsDenied event in both constructors, so denied items drop out
    ''' of the list through a fresh search.
    ''' </summary>
    Public Sub OnItemsDenied()
        OnSearch(False)
    End Sub

    ''' <summary>
    ''' Marks the page as loading, then runs OnThreadedSearch as an asynchronous task with the given
    ''' argument. OnThreadedSearch clears the loading flag when it finishes.
    ''' </summary>
    Public Sub OnSearch(obj As Object)

        IsPageLoading = True
        StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, obj)})
    End Sub

    Private Sub OnThreadedSearch(Obj As Object)
        ' The model query and the assignment run inside the UI dispatcher call, so the bound
        ' PendingApprovals collection is replaced on the UI thread.
        Shell.UIDispatcher.Invoke(Sub()
                                      ' A disabled locals or clinics filter sends an empty ID
                                      ' list. Role IDs are always sent, and StatesEnabled is
                                      ' passed as a flag.
                                      PendingApprovals = New Framework.WrappedThreadSafeObservableCollection(Of AppUserAppRoleClinicApproval)(m_RoleApprovalModel.GetList(IIf(LocalsEnabled, SelectedLocals.Select(Of Integer)(Function(_Location) _Location.ID).ToList(), New List(Of Integer)),
                                                 IIf(ClinicsEnabled, SelectedClinics.Select(Of Integer)(Function(_Clinics) _Clinics.ID).ToList(), New List(Of Integer)),
                                                 SelectedRoles.Select(Of Integer)(Function(_Roles) _Roles.ID).ToList(),
                                                 StatesEnabled))
                                  End Sub)
        ' Raised again after the dispatcher call, on top of the notification the PendingApprovals
        ' setter already raises.
        RaisePropertyChanged("PendingApprovals")

        IsPageLoading = False
    End Sub

    Private Sub OnCancel(Param As Object)
        ' Publishes a navigate-back event with no payload. Cancel does not check for unsaved work.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

End Class
