' Lets the user assign a customer service issue to a role at one location level (a clinic, a local
' agency or a state agency) and set its WIC task priority, then saves that assignment. The
' constructor stores the issue and calls Initialize, which loads the logged-in user's locations
' and either restores the stored assignment, recording its original IDs, or picks a default
' clinic. Each location-level flag and each location selection reloads AssignedToRoles from
' SecurityModule, so the role list always follows the current location. OnSave validates, then
' inside one TransactionScope inserts or updates the assignment and the issue, manages the resolve
' WIC task, closes the popup and reports the result. OnCancel and CancelConfirmation close the
' popup, prompting first when PageIsDirty is set.
Imports Tormevo.Model
Public Class CustomerServiceIssueAssignmentPopup
    Inherits ViewModelBase

    ''' <summary>
    ''' Location-level flags. Setting one of them True through its property clears the other two,
    ''' and clinic is the level in effect before Initialize runs.
    ''' </summary>
    Private m_IsLocationClinic As Boolean = True
    Private m_IsLocationLocalAgency As Boolean = False
    Private m_IsLocationStateWide As Boolean = False


    ''' <summary>
    ''' Every location the logged-in user belongs to, wrapped as view models.
    ''' GetAllClinicWorkLocationForUser fills all three, and each location-level setter refills its
    ''' own list when its flag is set to True.
    ''' </summary>
    Private m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private m_AllClinicsForUser As List(Of ClinicVM)


    Private m_LocalAgencies As List(Of LocalAgencyVM)
    Private m_Clinics As List(Of ClinicVM)

    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_SelectedClinic As ClinicVM

    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Roles for the currently selected location. Each location setter replaces this list, so a
    ''' role picked earlier may not belong to the new list.
    ''' </summary>
    Private m_AssignedToRoles As IList(Of AppRole)
    Private m_SelectedAssignedToRole As AppRole


    Private m_CustomerServiceIssueModel As CustomerServiceIssue

    ''' <summary>
    ''' IDs captured by Initialize from the stored assignment. OnSave compares them with the current
    ''' choices to decide whether anything needs writing. For a new issue with no stored assignment
    ''' they stay Nothing.
    ''' </summary>
    Private m_OrignialAssingedRoleID As Integer?
    Private m_OriginalTaskPriorityLevelID As Integer?
    Private m_OriginalSelectedStateID As Integer?
    Private m_OriginalSelectedLocalAgencyID As Integer?
    Private m_OriginalSelectedClinicID As Integer?

    ''' <summary>
    ''' True only when Initialize found the stored location in the user's own list. OnSave's
    ''' no-change checks for that location level also require the matching flag.
    ''' </summary>
    Private m_IsOriginalState As Boolean = False
    Private m_IsOriginalLocalAgency As Boolean = False
    Private m_IsOriginalClinic As Boolean = False
    Private m_ButtonContent As String


    Private m_IsNewIssue As Boolean
    Private m_SelectedTaskPriorityLevel As Lookup.WicTaskPriorityLevel
    ''' <summary>
    ''' When True, cancelling without saving posts the issue-created message and navigates back
    ''' instead of just closing the popup.
    ''' </summary>
    Private m_NavigateBackAfter As Boolean = False

    ''' <summary>
    ''' Initialize runs last, after the issue and flags are stored, because it reads the issue's
    ''' stored assignment.
    ''' </summary>
    Public Sub New(CustomerServiceIssueModel As CustomerServiceIssue, IsNewIssue As Boolean, Optional NavigateBackAfter As Boolean = False)
        m_CustomerServiceIssueModel = CustomerServiceIssueModel
        m_IsNewIssue = IsNewIssue
        m_NavigateBackAfter = NavigateBackAfter
        Initialize()
    End Sub

    ''' <summary>
    ''' Carries a "Role of Location" text, such as "Manager of Eastside" for role Manager at a
    ''' clinic displayed as Eastside. It is raised only when an existing issue is assigned or
    ''' reassigned, not when a new issue is created.
    ''' </summary>
    Public Event SaveButtonClicked(CurrentlyAssignedTo As String)

    ''' <summary>
    ''' Picking a priority clears its earlier validation error and marks the page dirty, so a later
    ''' cancel asks for confirmation.
    ''' </summary>
    Public Property SelectedTaskPriorityLevel As Lookup.WicTaskPriorityLevel
        Get
            Return m_SelectedTaskPriorityLevel
        End Get
        Set(value As Lookup.WicTaskPriorityLevel)
            ClearValidationErrors("SelectedTaskPriorityLevel")
            m_SelectedTaskPriorityLevel = value
            PageIsDirty = True
            RaisePropertyChanged("SelectedTaskPriorityLevel")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change notification. The location setters raise "AssignedToRoles"
    ''' themselves after they replace the backing field.
    ''' </summary>
    Public Property AssignedToRoles As IList(Of AppRole)
        Get
            Return m_AssignedToRoles
        End Get
        Set(value As IList(Of AppRole))
            m_AssignedToRoles = value
        End Set
    End Property

    Public Property SelectedAssignedToRole As AppRole
        Get
            Return m_SelectedAssignedToRole
        End Get
        Set(value As AppRole)
            ClearValidationErrors("SelectedAssignedToRole")
            m_SelectedAssignedToRole = value
            PageIsDirty = True
            RaisePropertyChanged("SelectedAssignedToRole")
        End Set
    End Property


    ''' <summary>
    ''' Setting True switches to clinic level. It reloads the user's clinics, selects the first one
    ''' through its property (which loads its roles and marks the page dirty), drops the agency
    ''' selections and clears their errors. Setting False changes only this flag and does not turn
    ''' another level on.
    ''' </summary>
    Public Property IsLocationClinic As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(value As Boolean)
            m_IsLocationClinic = value
            If m_IsLocationClinic Then
                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False
                m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)
                SelectedClinic = m_AllClinicsForUser.FirstOrDefault
                If SelectedClinic IsNot Nothing Then
                    m_AssignedToRoles = SecurityModule.GetAppRolesByClinicID(SelectedClinic.ID)
                End If
                ' The other selections are cleared through their fields, so their setters, with
                ' their dirty marking and role reloading, do not run.
                m_SelectedStateAgency = Nothing
                m_SelectedLocalAgency = Nothing
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")
            End If


            ' All three flags and AgencyWidth are raised together because changing one level can
            ' change the other two flags.
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth", "AssignedToRoles")
        End Set
    End Property
    ''' <summary>
    ''' Returns the inverse of IsLocationClinic, so it is True at local agency level, at state
    ''' level, and when no level is on.
    ''' </summary>
    Public ReadOnly Property ShouldClinicbeVisible As Boolean
        Get
            If IsLocationClinic Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' True only when neither the clinic nor the local agency level is on.
    ''' </summary>
    Public ReadOnly Property ShouldAgencybeVisible As Boolean
        Get
            If IsLocationClinic OrElse IsLocationLocalAgency Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' Works the same way as IsLocationClinic, for the user's local agencies: it reloads them,
    ''' selects the first one, loads its roles and drops the clinic and state selections.
    ''' </summary>
    Public Property IsLocationLocalAgency As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(value As Boolean)
            m_IsLocationLocalAgency = value
            If m_IsLocationLocalAgency Then
                m_IsLocationClinic = False
                m_IsLocationStateWide = False
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
                SelectedLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault
                If SelectedLocalAgency IsNot Nothing Then
                    m_AssignedToRoles = SecurityModule.GetAppRolesByLocalAgencyID(SelectedLocalAgency.ID)
                End If
                m_SelectedStateAgency = Nothing
                m_SelectedClinic = Nothing
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedStateAgency")
            End If
            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth", "AssignedToRoles")
        End Set
    End Property

    ''' <summary>
    ''' Has the same condition as ShouldAgencybeVisible. It is False whenever the clinic or the
    ''' local agency level is on.
    ''' </summary>
    Public ReadOnly Property ShouldLocalAgencybeVisible As Boolean
        Get
            If IsLocationLocalAgency OrElse IsLocationClinic Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Works the same way as the other level setters, for the user's state agencies. Initialize
    ''' sets it to True for a state-context user whose issue has no stored assignment.
    ''' </summary>
    Public Property IsLocationStateWide As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(value As Boolean)
            m_IsLocationStateWide = value

            If m_IsLocationStateWide Then
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault

                If SelectedStateAgency IsNot Nothing Then
                    m_AssignedToRoles = SecurityModule.GetAppRolesByStateID(SelectedStateAgency.ID)
                End If
                m_SelectedLocalAgency = Nothing
                m_SelectedClinic = Nothing
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
            End If

            RaisePropertyChanged("IsLocationClinic", "IsLocationLocalAgency", "IsLocationStateWide", "AgencyWidth", "AssignedToRoles")
        End Set
    End Property

    ''' <summary>
    ''' Loads all three location lists the first time it is read while the state list is still
    ''' Nothing. LocalAgencies and Clinics have no such fallback and rely on Initialize having
    ''' loaded them.
    ''' </summary>
    Public ReadOnly Property StateAgencies() As List(Of StateAgencyVM)
        Get
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllClinicWorkLocationForUser()
            End If
            Return m_AllStateAgenciesForUser
        End Get

    End Property

    Public ReadOnly Property LocalAgencies() As List(Of LocalAgencyVM)
        Get
            Return m_AllLocalAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property Clinics() As List(Of ClinicVM)
        Get
            Return m_AllClinicsForUser
        End Get

    End Property
    ''' <summary>
    ''' A non-null agency replaces the role list with that agency's roles and marks the page dirty.
    ''' Setting Nothing clears the selection and notifies, but keeps the previous roles and the
    ''' dirty state.
    ''' </summary>
    Public Property SelectedStateAgency As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(value As StateAgencyVM)
            ClearValidationErrors("SelectedStateAgency")
            m_SelectedStateAgency = value
            If m_SelectedStateAgency IsNot Nothing Then
                m_AssignedToRoles = SecurityModule.GetAppRolesByStateID(m_SelectedStateAgency.ID)
                PageIsDirty = True
            End If

            RaisePropertyChanged("SelectedStateAgency", "AssignedToRoles")
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as SelectedStateAgency, for a local agency. Initialize assigns it
    ''' through this property, so a matched stored agency marks the page dirty during setup.
    ''' </summary>
    Public Property SelectedLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As LocalAgencyVM)
            ClearValidationErrors("SelectedLocalAgency")
            m_SelectedLocalAgency = value


            If m_SelectedLocalAgency IsNot Nothing Then
                m_AssignedToRoles = SecurityModule.GetAppRolesByLocalAgencyID(m_SelectedLocalAgency.ID)
                PageIsDirty = True
            End If

            RaisePropertyChanged("SelectedLocalAgency", "AssignedToRoles")
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as SelectedStateAgency, for a clinic.
    ''' </summary>
    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicVM)
            ClearValidationErrors("SelectedClinic")
            m_SelectedClinic = value
            If m_SelectedClinic IsNot Nothing Then
                m_AssignedToRoles = SecurityModule.GetAppRolesByClinicID(m_SelectedClinic.ID)
                PageIsDirty = True
            End If
            RaisePropertyChanged("SelectedClinic", "AssignedToRoles")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnSave. BPCancelCommand does the same for
    ''' OnCancel.
    ''' </summary>
    Public ReadOnly Property OkCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' With unsaved changes, the user is asked Yes/No/Cancel and CancelConfirmation handles the
    ''' answer. Without changes, the popup closes at once.
    ''' </summary>
    Private Sub OnCancel(Navigate As Object)

        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            ' Nothing has changed, get out of dodge!

            If m_NavigateBackAfter Then
                ' A caller that asked to navigate back is told the issue was created, with its ID
                ' appended, before the back navigation is published.
                ShowPopup = False
                PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreated & m_CustomerServiceIssueModel.ID)
                ' Navigate the screen...
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
            Else
                ShowPopup = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' No discards the changes and closes the popup. Yes runs a full OnSave, which can still fail
    ''' validation and leave the popup open. Cancel does nothing, so the popup stays as it was.
    ''' </summary>
    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' User wants to cancel out. Close up the pop-up.
        If e.Result = MessageBoxResult.No Then
            If m_NavigateBackAfter Then

                PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreated & m_CustomerServiceIssueModel.ID)
                PageIsDirty = False
                ShowPopup = False
                ' Navigate the screen...
                EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

            Else
                ' Clearing errors and the dirty flag here means the next opening of this popup
                ' starts without stale messages or a cancel prompt.
                ClearAllValidationErrors()
                ShowValidationErrorSummaryPopup = False
                PageIsDirty = False
                ShowPopup = False

            End If
        Else
            If e.Result = MessageBoxResult.Yes Then
                ' Do the save.
                OnSave(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the full name of the user who last modified the stored assignment. It returns an
    ''' empty string when there is no assignment or that user has no person record.
    ''' </summary>
    Public ReadOnly Property AssignedBy() As String
        Get

            Dim UserPerson As AppUser = Nothing
            If m_CustomerServiceIssueModel IsNot Nothing AndAlso m_CustomerServiceIssueModel.CustomerServiceIssueAssignment IsNot Nothing Then
                UserPerson = CustomerServiceIssueAssignment.GetPersonByID(m_CustomerServiceIssueModel.CustomerServiceIssueAssignment.LastModifiedByAppUserID)
            End If

            If UserPerson IsNot Nothing AndAlso UserPerson.Person IsNot Nothing Then
                Return UserPerson.Person.FullName
            End If


            Return String.Empty
        End Get

    End Property

    ''' <summary>
    ''' Short date of the stored assignment's last modification, or Nothing when the issue has no
    ''' assignment yet.
    ''' </summary>
    Public ReadOnly Property AssignmentDate() As String
        Get
            If m_CustomerServiceIssueModel IsNot Nothing AndAlso m_CustomerServiceIssueModel.CustomerServiceIssueAssignment IsNot Nothing Then

                Return m_CustomerServiceIssueModel.CustomerServiceIssueAssignment.LastModifiedDate.ToShortDateString
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only when the issue already has a stored assignment, which is also when AssignedBy and
    ''' AssignmentDate have values.
    ''' </summary>
    Public ReadOnly Property IsAssignedByVisible() As Boolean
        Get
            If m_CustomerServiceIssueModel IsNot Nothing AndAlso m_CustomerServiceIssueModel.CustomerServiceIssueAssignment IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Get

    End Property

    ''' <summary>
    ''' Loads the user's location lists, then restores the stored assignment or picks defaults, then
    ''' applies the user's location context. The stored assignment is checked for a state, then a
    ''' local agency, then a clinic ID, so only the first ID present decides the level.
    ''' </summary>
    Private Sub Initialize()

        If m_AllStateAgenciesForUser Is Nothing OrElse m_AllStateAgenciesForUser.Count = 0 Then
            GetAllClinicWorkLocationForUser()
        End If

        ' Fields are set directly in this block so the level setters do not reload lists or
        ' reselect the first location in place of the stored one.
        If m_CustomerServiceIssueModel.CustomerServiceIssueAssignment IsNot Nothing Then
            Dim CustomerServiceAssign = m_CustomerServiceIssueModel.CustomerServiceIssueAssignment
            If CustomerServiceAssign.StateAgencyID.HasValue Then
                m_IsLocationLocalAgency = False
                m_IsLocationClinic = False
                m_IsLocationStateWide = True
                SelectedLocalAgency = Nothing
                ' The stored agency is looked up in the user's own list. If it is not there, the
                ' selection stays Nothing and m_IsOriginalState stays False, but the roles are
                ' still loaded from the stored ID.
                m_SelectedStateAgency = m_AllStateAgenciesForUser.Where(Function(_SA) _SA.ID = CustomerServiceAssign.StateAgencyID.Value).Select(Function(_SA) _SA).SingleOrDefault
                m_SelectedClinic = Nothing

                If m_SelectedStateAgency IsNot Nothing Then
                    m_OriginalSelectedStateID = New Integer?(m_SelectedStateAgency.ID)
                    m_IsOriginalState = True
                End If
                m_AssignedToRoles = SecurityModule.GetAppRolesByStateID(CustomerServiceAssign.StateAgencyID.Value)
            ElseIf CustomerServiceAssign.LocalAgencyID.HasValue Then
                m_IsLocationLocalAgency = True
                m_IsLocationClinic = False
                m_IsLocationStateWide = False
                ' For example, a stored local agency 12 found in the user's list becomes the
                ' selection, its ID 12 is kept as the original, and its roles are loaded below.
                SelectedLocalAgency = m_AllLocalAgenciesForUser.Where(Function(_LA) _LA.ID = CustomerServiceAssign.LocalAgencyID.Value).Select(Function(_LA) _LA).SingleOrDefault
                m_SelectedStateAgency = Nothing
                m_SelectedClinic = Nothing
                If SelectedLocalAgency IsNot Nothing Then
                    m_OriginalSelectedLocalAgencyID = New Integer?(SelectedLocalAgency.ID)
                    m_IsOriginalLocalAgency = True
                End If

                m_AssignedToRoles = SecurityModule.GetAppRolesByLocalAgencyID(CustomerServiceAssign.LocalAgencyID.Value)
            ElseIf CustomerServiceAssign.ClinicID.HasValue Then
                m_IsLocationLocalAgency = False
                m_IsLocationClinic = True
                m_IsLocationStateWide = False
                SelectedLocalAgency = Nothing
                m_SelectedStateAgency = Nothing
                ' A stored clinic is handled like the other two levels. The clinic level flag set
                ' here matches the default, but it is set explicitly to override any earlier
                ' value.
                m_SelectedClinic = m_AllClinicsForUser.Where(Function(_CL) _CL.ID = CustomerServiceAssign.ClinicID.Value).Select(Function(_CL) _CL).SingleOrDefault
                If m_SelectedClinic IsNot Nothing Then
                    m_OriginalSelectedClinicID = New Integer?(m_SelectedClinic.ID)
                    m_IsOriginalClinic = True
                End If
                m_AssignedToRoles = SecurityModule.GetAppRolesByClinicID(CustomerServiceAssign.ClinicID.Value)
            End If

            ' The stored role is matched only against the roles of the restored location. If it is
            ' missing from that list, no role is selected and no original role ID is kept.
            If CustomerServiceAssign.AppRoleID.HasValue Then
                m_SelectedAssignedToRole = m_AssignedToRoles.Where(Function(_Role) _Role.ID = CustomerServiceAssign.AppRoleID.Value).SingleOrDefault

            End If

            If m_SelectedAssignedToRole IsNot Nothing Then
                m_OrignialAssingedRoleID = New Integer?(m_SelectedAssignedToRole.ID)
            End If


            ' WIC Task Priority
            If m_CustomerServiceIssueModel.ctWICTaskPriorityLevelID IsNot Nothing Then
                ' The priority is restored only for issues with a stored assignment. It is looked
                ' up by ID among the configured WIC task priority levels.
                m_SelectedTaskPriorityLevel = ConfigurationVM.WICTaskPriorityLevels.Where(Function(_TaskPriority) _TaskPriority.ID = m_CustomerServiceIssueModel.ctWICTaskPriorityLevelID.Value).Select(Function(_TaskPriority) _TaskPriority).SingleOrDefault
            End If

            If m_SelectedTaskPriorityLevel IsNot Nothing Then
                m_OriginalTaskPriorityLevelID = New Integer?(m_SelectedTaskPriorityLevel.ID)
            End If
        Else

            ' No stored assignment: the clinic level stays in effect and a default clinic with its
            ' roles is chosen.
            SelectDefaultChoices()
        End If

        ' With no stored assignment, setting True runs the setter. It selects the user's first
        ' state agency, reloads roles, clears the clinic and local agency, and marks the page
        ' dirty when an agency exists.
        If AppUser.LocationContext = LocationContext.State Then
            ' If State display the State pages that were assigned previuosly

            If m_CustomerServiceIssueModel.CustomerServiceIssueAssignment Is Nothing Then
                IsLocationStateWide = True
            End If
        Else
            ' For a user outside state context this runs the setter with False. That only clears
            ' the state flag and raises the notifications.
            IsLocationStateWide = False
        End If

    End Sub

    ''' <summary>
    ''' Validates first. On success it writes everything inside one transaction and closes the
    ''' popup. On failure it shows the validation summary and leaves the popup open.
    ''' </summary>
    Private Sub OnSave(Navigate As Object)
        ClearAllValidationErrors()
        Validate()

        If Me.IsValid Then
            Try
                ' scope.Complete is reached only at the end of the block, so an exception from any
                ' insert, update or task call leaves the transaction uncompleted and its writes
                ' are rolled back.
                Using scope = New System.Transactions.TransactionScope()
                    Dim AssignedTo = New CustomerServiceIssueAssignment
                    ' The dirty flag is cleared before any write, so it is already False when the
                    ' popup closes on any path below.
                    PageIsDirty = False

                    ' The new assignment gets exactly one location ID, chosen by the first level
                    ' flag that is set, in the order state, local agency, clinic.
                    If IsLocationStateWide Then
                        AssignedTo.StateAgencyID = New Integer?(SelectedStateAgency.ID)

                    ElseIf IsLocationLocalAgency Then
                        AssignedTo.LocalAgencyID = New Integer?(SelectedLocalAgency.ID)

                    ElseIf IsLocationClinic Then

                        AssignedTo.ClinicID = New Integer?(SelectedClinic.ID)

                    End If

                    ' Validate guarantees a selected role before this point, because IsValid is
                    ' False without one.
                    AssignedTo.AppRoleID = New Integer?(m_SelectedAssignedToRole.ID)

                    If m_CustomerServiceIssueModel IsNot Nothing Then
                        ' New Customer Service Issue
                        If m_IsNewIssue Then

                            ' The returned assignment supplies the ID that links it to the issue.
                            ' That link must be set before the issue is saved.
                            Dim updatedCustomerServiceIssueAssignment As CustomerServiceIssueAssignment = CustomerServiceIssueAssignment.InsertOrUpdateCustomerServiceIssueAssignment(AssignedTo)
                            m_CustomerServiceIssueModel.CustomerServiceIssueAssignmentID = New Integer?(updatedCustomerServiceIssueAssignment.ID)
                            If m_SelectedTaskPriorityLevel IsNot Nothing Then
                                m_CustomerServiceIssueModel.ctWICTaskPriorityLevelID = New Integer?(m_SelectedTaskPriorityLevel.ID)
                            End If
                            CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)
                            ShowPopup = False

                            'Create the Resolve WIC Task here.
                            WICTask.CreateCustomerServiceIssueAssignedToResolveTask(m_CustomerServiceIssueModel)

                            PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueCreatedAndAssigned & m_CustomerServiceIssueModel.ID)
                            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

                        Else
                            ' An existing issue that already has an assignment. If the role, the
                            ' priority and the location level and ID all equal their originals,
                            ' nothing is written and only a no-change message is shown. For
                            ' example, original clinic 7 with role 3 and priority 2, saved
                            ' unchanged, takes the clinic branch. Changing the role to 4 falls
                            ' through to the update.
                            If m_CustomerServiceIssueModel.CustomerServiceIssueAssignmentID IsNot Nothing Then
                                ' Has there been changes to the Currently Assigned Role or Task Priority
                                If m_OrignialAssingedRoleID.HasValue AndAlso m_OrignialAssingedRoleID.Value = SelectedAssignedToRole.ID AndAlso m_OriginalTaskPriorityLevelID.HasValue AndAlso m_OriginalTaskPriorityLevelID.Value = SelectedTaskPriorityLevel.ID AndAlso m_IsOriginalState AndAlso m_IsLocationStateWide AndAlso m_OriginalSelectedStateID.Value = SelectedStateAgency.ID Then

                                    PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssignmentNoChange)
                                    ShowPopup = False

                                ElseIf m_OrignialAssingedRoleID.HasValue AndAlso m_OrignialAssingedRoleID.Value = SelectedAssignedToRole.ID AndAlso m_OriginalTaskPriorityLevelID.HasValue AndAlso m_OriginalTaskPriorityLevelID.Value = SelectedTaskPriorityLevel.ID AndAlso m_IsOriginalState AndAlso m_IsLocationStateWide AndAlso m_OriginalSelectedStateID.Value = SelectedStateAgency.ID Then

                                    PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssignmentNoChange)
                                    ShowPopup = False

                                ElseIf m_OrignialAssingedRoleID.HasValue AndAlso m_OrignialAssingedRoleID.Value = SelectedAssignedToRole.ID AndAlso m_OriginalTaskPriorityLevelID.HasValue AndAlso m_OriginalTaskPriorityLevelID.Value = SelectedTaskPriorityLevel.ID AndAlso m_IsOriginalLocalAgency AndAlso m_IsLocationLocalAgency AndAlso m_OriginalSelectedLocalAgencyID.Value = SelectedLocalAgency.ID Then

                                    PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssignmentNoChange)
                                    ShowPopup = False

                                ElseIf m_OrignialAssingedRoleID.HasValue AndAlso m_OrignialAssingedRoleID.Value = SelectedAssignedToRole.ID AndAlso m_OriginalTaskPriorityLevelID.HasValue AndAlso m_OriginalTaskPriorityLevelID.Value = SelectedTaskPriorityLevel.ID AndAlso m_IsOriginalClinic AndAlso m_IsLocationClinic AndAlso m_OriginalSelectedClinicID.Value = SelectedClinic.ID Then

                                    PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssignmentNoChange)
                                    ShowPopup = False

                                Else
                                    ' Setting ID to ensure that Assignment gets Updated instead of creating new one
                                    AssignedTo.ID = m_CustomerServiceIssueModel.CustomerServiceIssueAssignmentID.Value
                                    ' Update Related Data visible within Screen
                                    Dim updatedIssueAssignment As CustomerServiceIssueAssignment = CustomerServiceIssueAssignment.InsertOrUpdateCustomerServiceIssueAssignment(AssignedTo)
                                    ' If the issue was previously assigned and changed then the TaskPriority gets persisted here
                                    If m_SelectedTaskPriorityLevel IsNot Nothing AndAlso (m_OriginalTaskPriorityLevelID Is Nothing OrElse m_OriginalTaskPriorityLevelID.Value <> SelectedTaskPriorityLevel.ID) Then
                                        ' The priority is written to the issue when there was no
                                        ' original priority or when it differs.
                                        m_CustomerServiceIssueModel.ctWICTaskPriorityLevelID = New Integer?(m_SelectedTaskPriorityLevel.ID)
                                        CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)
                                    End If
                                    ' Update the issue just in memory, as it is used elsewhere on the screen (notably in the Actions at the bottom of the screen)
                                    m_CustomerServiceIssueModel.CustomerServiceIssueAssignment = updatedIssueAssignment
                                    ' The status message is posted after the assignment update and
                                    ' the optional issue update, and before the WIC task calls.
                                    PostStatusMessage(StringTable.CustomerServiceIssue.InformationalMessages.IssueReAssigned)
                                    ShowPopup = False
                                    ' Resolved and Then reassigned 
                                    WICTask.CloseCustomerServiceIssueWICTask(m_CustomerServiceIssueModel.ID)

                                    ' The old resolve task was closed just before this call, so
                                    ' the issue has one open resolve task for the new assignee.
                                    WICTask.CreateCustomerServiceIssueAssignedToResolveTask(m_CustomerServiceIssueModel)

                                    ' The location text comes from the first non-null selection,
                                    ' in the order clinic, local agency, state agency. The level
                                    ' setters normally leave only one of them set.
                                    If m_SelectedAssignedToRole IsNot Nothing Then
                                        Dim RoleAssignedTo As String = String.Empty
                                        If m_SelectedClinic IsNot Nothing Then
                                            RoleAssignedTo = String.Format("{0} of {1}", m_SelectedAssignedToRole.Name, m_SelectedClinic.DisplayName)
                                        ElseIf m_SelectedLocalAgency IsNot Nothing Then
                                            RoleAssignedTo = String.Format("{0} of {1}", m_SelectedAssignedToRole.Name, m_SelectedLocalAgency.DisplayName)
                                        ElseIf m_SelectedStateAgency IsNot Nothing Then
                                            RoleAssignedTo = String.Format("{0} of {1}", m_SelectedAssignedToRole.Name, m_SelectedStateAgency.StateAgencyName)
                                        End If
                                        RaiseEvent SaveButtonClicked(RoleAssignedTo)
                                    End If
                                End If
                            Else
                                'The Assignments were empty in the Customer Issues.
                                Dim updatedCustomerServiceIssueAssignment As CustomerServiceIssueAssignment = CustomerServiceIssueAssignment.InsertOrUpdateCustomerServiceIssueAssignment(AssignedTo)
                                ' The issue had no assignment. This path inserts one, links it and
                                ' saves the issue in the same way as the new-issue path, but it
                                ' stays on the screen and raises SaveButtonClicked instead of
                                ' navigating back.
                                m_CustomerServiceIssueModel.CustomerServiceIssueAssignmentID = New Integer?(updatedCustomerServiceIssueAssignment.ID)
                                If m_SelectedTaskPriorityLevel IsNot Nothing Then
                                    m_CustomerServiceIssueModel.ctWICTaskPriorityLevelID = New Integer?(m_SelectedTaskPriorityLevel.ID)
                                End If
                                CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(m_CustomerServiceIssueModel)
                                ShowPopup = False


                                WICTask.CreateCustomerServiceIssueAssignedToResolveTask(m_CustomerServiceIssueModel)

                                ' The message template receives the issue ID as a format argument
                                ' rather than by concatenation.
                                PostStatusMessage(String.Format(StringTable.CustomerServiceIssue.InformationalMessages.IssueAssigned, m_CustomerServiceIssueModel.ID))


                                If m_SelectedAssignedToRole IsNot Nothing Then
                                    Dim RoleAssignedTo As String = String.Empty
                                    If m_SelectedClinic IsNot Nothing Then
                                        RoleAssignedTo = String.Format("{0} of {1}", m_SelectedAssignedToRole.Name, m_SelectedClinic.DisplayName)
                                    ElseIf m_SelectedLocalAgency IsNot Nothing Then
                                        RoleAssignedTo = String.Format("{0} of {1}", m_SelectedAssignedToRole.Name, m_SelectedLocalAgency.DisplayName)
                                    ElseIf m_SelectedStateAgency IsNot Nothing Then
                                        RoleAssignedTo = String.Format("{0} of {1}", m_SelectedAssignedToRole.Name, m_SelectedStateAgency.StateAgencyName)
                                    End If
                                    RaiseEvent SaveButtonClicked(RoleAssignedTo)
                                End If
                            End If
                        End If
                    End If
                    ' Marks the transaction to commit when the Using block disposes the scope.
                    scope.Complete()
                End Using
            Catch ex As Exception
                ' The exception is rethrown unchanged, so callers see the original error and stack
                ' after the transaction has rolled back.
                Throw
            End Try
        Else
            ' Shows the summary of the errors Validate just added. The popup stays open.
            IsValidationErrorSummaryVisible = True
            RaisePropertyChanged()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all three location lists from the logged-in user, replacing any earlier lists and
    ''' their view-model instances.
    ''' </summary>
    Private Sub GetAllClinicWorkLocationForUser()

        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(AppUser.LoggedInUser.LocalAgencies)
        m_AllClinicsForUser = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)

    End Sub

    ''' <summary>
    ''' Prefers the current clinic and wraps it in a new ClinicVM, which is therefore not one of the
    ''' instances in m_AllClinicsForUser. Otherwise it uses the user's first clinic. The role list
    ''' is left unchanged when no clinic is found.
    ''' </summary>
    Public Sub SelectDefaultChoices()
        ' Use whatever the current clinic is, else use the first one.
        Dim currentlySelectedClinic As Model.Clinic = Model.Clinic.Current
        If currentlySelectedClinic IsNot Nothing Then
            m_SelectedClinic = New ClinicVM(currentlySelectedClinic)
        Else
            ' Initialize has already loaded m_AllClinicsForUser at this point, so Count can be
            ' read without a null check.
            If m_AllClinicsForUser.Count > 0 Then
                m_SelectedClinic = m_AllClinicsForUser.FirstOrDefault
            Else
                m_SelectedClinic = Nothing
            End If
        End If
        If m_SelectedClinic IsNot Nothing Then
            m_AssignedToRoles = SecurityModule.GetAppRolesByClinicID(m_SelectedClinic.ID)
        End If

    End Sub

    ''' <summary>
    ''' Wraps each state agency in a new StateAgencyVM, keeping the input order. An empty input
    ''' gives an empty list, and the input must not be Nothing because For Each would throw. The two
    ''' functions below follow the same pattern for local agencies and clinics.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)
        Dim ListResult As New List(Of StateAgencyVM)
        For Each state In StateAgencies
            Dim lStateAgencyVM As New StateAgencyVM With {.StateAgency = state}
            ListResult.Add(lStateAgencyVM)
        Next
        Return ListResult
    End Function

    Private Function ConvertToLocalAgencyVM(LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)
        Dim ListResult As New List(Of LocalAgencyVM)
        For Each LocalAgency In LocalAgencies
            Dim lLocalAgencyVM As New LocalAgencyVM
            lLocalAgencyVM.LocalAgency = LocalAgency
            ListResult.Add(lLocalAgencyVM)
        Next
        Return ListResult
    End Function
    Private Function ConvertToClinicVM(Clinics As IList(Of Model.Clinic)) As List(Of ClinicVM)
        Dim ListResult As New List(Of ClinicVM)
        For Each Clinic As Model.Clinic In Clinics
            Dim lClinicVM As New ClinicVM
            lClinicVM.Clinic = Clinic
            ListResult.Add(lClinicVM)
        Next
        Return ListResult
    End Function

    ''' <summary>
    ''' A state agency is required only at state level. Clinic and local agency selections are not
    ''' checked here.
    ''' </summary>
    Private Sub Validate()
        ' Validation
        If m_IsLocationStateWide AndAlso m_SelectedStateAgency Is Nothing Then
            AddValidationError("SelectedStateAgency", StringTable.Clinic.ValidationErrorMessages.StateAgencyRequired, MessageType.Erratum)
        End If
        ' The priority is checked only when a role is selected. With neither set, only the role
        ' error appears, and the priority error shows up on the next save once a role is picked.
        If m_SelectedAssignedToRole Is Nothing Then
            AddValidationError("SelectedAssignedToRole", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedAssignedToRole, MessageType.Erratum)
        Else
            If m_SelectedTaskPriorityLevel Is Nothing Then
                AddValidationError("SelectedTaskPriorityLevel", StringTable.CustomerServiceIssue.ValidationErrorMessages.SelectedTaskPriorityLevel, MessageType.Erratum)
            Else
            End If
        End If
    End Sub

End Class
