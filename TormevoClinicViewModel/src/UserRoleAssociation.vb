Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model

''' <summary>
''' Edits one user's roles at one clinic or local agency. It holds unsaved adds and removals
''' until Save and checks the user's FTE across all locations.
''' </summary>
Public Class UserRoleAssociation
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private m_UnAssignedRoles As ObservableCollection(Of AppRoleWithStatus)
    Private m_AssignedRoles As ObservableCollection(Of AppUserAppRoleClinicVM)
    Private m_AppUserVM As AppUserVM
    Private m_Clinic As ClinicVM
    Private m_ClinicID As Integer
    Private m_LocationName As String
    Private m_SelectedAssignedRole As AppUserAppRoleClinicVM
    Private m_OtherLocationRolesFTEs As List(Of LocationRoleFTEInformation)
    Private m_AllAppRoles As List(Of AppRole)
    Private m_Roles As List(Of AppRole)
    Private m_RemovedAppUserAppRoleClinicVMList As List(Of AppUserAppRoleClinicVM)
    Private m_LocalAgency As LocalAgencyVM
    Private m_LocalAgencyID As Integer
    Private m_LocalAgencyName As String
    Private m_IsInClinicMode As Boolean = False
    Private m_NavigatedViaUserSearch As Boolean

    ''' <summary>
    ''' The UserID, List of Assigned Roles
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RefreshClinicStaffFTEList(ByVal UserID As Integer, ByVal AssignedRoles As ObservableCollection(Of AppUserAppRoleClinicVM))
    ''' <summary>
    ''' The UserID, List of Assigned Roles
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RefreshLocalAgencyStaffFTEList(ByVal UserID As Integer, ByVal AssignedRoles As ObservableCollection(Of AppUserAppRoleClinicVM))
    ''' <summary>
    ''' The UserID, List of Assigned Roles
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RefreshUserSearchStaffFTEList(ByVal UserID As Integer, ByVal AssignedRoles As ObservableCollection(Of AppUserAppRoleClinicVM))

    Public Sub New(ByVal AppUserVM As AppUserVM, ByVal EditClinicID As Integer?, ByVal EditLocalAgencyID As Integer?, ByVal LocationName As String, ByVal AllLocationUsersAndRoles As ObservableCollection(Of AppUserAppRoleClinicVM), ByVal IsInClinicMode As Boolean, Optional NavigatedViaUserSearch As Boolean = False)
        m_IsInClinicMode = IsInClinicMode
        m_NavigatedViaUserSearch = NavigatedViaUserSearch
        If m_IsInClinicMode Then
            ' Assigning Integer? to Integer throws when it has no value, so the ID for the
            ' current mode must be supplied. The ID for the other mode stays 0.
            m_ClinicID = EditClinicID
        Else
            m_LocalAgencyID = EditLocalAgencyID
        End If
        m_LocationName = LocationName

        m_AppUserVM = AppUserVM
        Dim CurrentLocationUserRoles = AllLocationUsersAndRoles

        If CurrentLocationUserRoles IsNot Nothing AndAlso CurrentLocationUserRoles.Count > 0 Then
            If m_IsInClinicMode Then
                ' The passed collection is expected to hold rows for this location only. This
                ' takes every row of this user that carries a ClinicID, or a LocalAgencyID in
                ' local agency mode.
                m_AssignedRoles = New ObservableCollection(Of AppUserAppRoleClinicVM)(From x In CurrentLocationUserRoles Where x.ClinicID.HasValue = True AndAlso x.AppUserID = m_AppUserVM.ID)
            Else
                m_AssignedRoles = New ObservableCollection(Of AppUserAppRoleClinicVM)(From x In CurrentLocationUserRoles Where x.LocalAgencyID.HasValue AndAlso x.AppUserID = m_AppUserVM.ID)
            End If

        Else
            m_AssignedRoles = New ObservableCollection(Of AppUserAppRoleClinicVM)()
        End If
        Initialize()

    End Sub

    ''' <summary>
    ''' Loads the role list, builds the other-locations FTE summary from saved assignments and
    ''' non-denied approvals, and wires validation and dirty handlers.
    ''' </summary>
    Private Sub Initialize()
        m_Roles = AppRole.GetAllAppRoles()

        'Filter State Roles
        m_AllAppRoles = (From x In m_Roles Where x.IsActive AndAlso (x.IsStateRole = False)).ToList()

        'So information can be entered into the assigned role from an Add operation or error condition we need to add 
        'event handlers for the existing assigned roles in the grid.
        For Each assignedRole As AppUserAppRoleClinicVM In m_AssignedRoles
            AddHandler assignedRole.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue
        Next

        Dim AllAppUserClinicsAndApprovals As New List(Of AppUserAppRoleClinicVM)

        Dim ExistingUserRoleAppRoleClinics = AppUserAppRoleClinic.GetAppUserAppRoleClinicsByUserSystemID(Me.AppUserVM.ID)
        Dim UserRoleApprovals = AppUserAppRoleClinicApproval.GetAppUserAppRoleClinicApprovalsByUserSystemID(Me.AppUserVM.ID)

        If ExistingUserRoleAppRoleClinics IsNot Nothing AndAlso ExistingUserRoleAppRoleClinics.Count > 0 Then
            AllAppUserClinicsAndApprovals.AddRange(ExistingUserRoleAppRoleClinics.Select(Function(x) New AppUserAppRoleClinicVM(x)))
        End If

        If UserRoleApprovals IsNot Nothing AndAlso UserRoleApprovals.Count > 0 Then
            ' Denied approvals are left out so they don't count toward the user's FTE
            ' elsewhere.
            AllAppUserClinicsAndApprovals.AddRange((From x In UserRoleApprovals Where x.IsDenied = False).Select(Function(x) New AppUserAppRoleClinicVM(x)))
        End If

        m_OtherLocationRolesFTEs = New List(Of LocationRoleFTEInformation)()

        If AllAppUserClinicsAndApprovals.Count > 0 Then

            'This should be leveraged to calculate the amount of time staff spend in total throughout the system
            Dim statesWhereTheyHaveAnFTE = (From x In AllAppUserClinicsAndApprovals Where x.StateID.HasValue Select x.StateID).Distinct()
            Dim localAgenciesWhereTheyHaveAnFTE = (From x In AllAppUserClinicsAndApprovals Where x.LocalAgencyID.HasValue Select x.LocalAgencyID).Distinct()
            Dim clinicsWhereTheyHaveAnFTE = (From x In AllAppUserClinicsAndApprovals Where x.ClinicID.HasValue Select x.ClinicID).Distinct()

            If statesWhereTheyHaveAnFTE IsNot Nothing AndAlso statesWhereTheyHaveAnFTE.Count > 0 Then
                ' State rows are never excluded, because this screen only edits clinic or
                ' local agency roles.
                For Each currState In statesWhereTheyHaveAnFTE
                    Dim otherStateRoles = (From x In AllAppUserClinicsAndApprovals Where x.StateID = currState).ToList()
                    m_OtherLocationRolesFTEs.Add(New LocationRoleFTEInformation(otherStateRoles, LocationContext.State, currState.Value))
                Next

            End If

            If localAgenciesWhereTheyHaveAnFTE IsNot Nothing AndAlso localAgenciesWhereTheyHaveAnFTE.Count > 0 Then
                For Each currLocalAgency In localAgenciesWhereTheyHaveAnFTE
                    ' In clinic mode m_LocalAgencyID is 0, so every local agency counts as
                    ' another location. Only the location being edited is excluded.
                    If currLocalAgency <> m_LocalAgencyID Then
                        Dim otherLocalAgencyRoles = (From x In AllAppUserClinicsAndApprovals Where x.LocalAgencyID = currLocalAgency).ToList()
                        m_OtherLocationRolesFTEs.Add(New LocationRoleFTEInformation(otherLocalAgencyRoles, LocationContext.LocalHealthAgency, currLocalAgency.Value))
                    End If
                Next

            End If

            If clinicsWhereTheyHaveAnFTE IsNot Nothing AndAlso clinicsWhereTheyHaveAnFTE.Count > 0 Then

                For Each currClinic In clinicsWhereTheyHaveAnFTE
                    If currClinic <> m_ClinicID Then

                        Dim otherClinicRoles = (From x In AllAppUserClinicsAndApprovals Where x.ClinicID = currClinic).ToList()

                        m_OtherLocationRolesFTEs.Add(New LocationRoleFTEInformation(otherClinicRoles, LocationContext.Clinic, currClinic.Value))

                    End If
                Next

            End If

        End If

        Dim AssignedRoleIDs = (From x In m_AssignedRoles Select x.AppRoleID).ToList()

        'The unassigned roles will be the role in the list of roles that is not a state role and not in the user's AppUserRoles
        m_UnAssignedRoles = New ObservableCollection(Of AppRoleWithStatus)((From x In m_AllAppRoles Where (Not AssignedRoleIDs.Contains(x.ID))).Select(Function(x) New AppRoleWithStatus(x)))

        If m_UnAssignedRoles IsNot Nothing AndAlso m_UnAssignedRoles.Count > 0 Then
            For Each UnAssignedRole As AppRoleWithStatus In m_UnAssignedRoles
                'Attach an event Handler for Role UI Binded Validation
                AddHandler UnAssignedRole.ValidateUnAssignedRoles, AddressOf OnValidateUnAssignedRoles
            Next
        End If

        If m_AssignedRoles IsNot Nothing AndAlso m_AssignedRoles.Count > 0 Then
            For Each assignedRole As AppUserAppRoleClinicVM In m_AssignedRoles
                'Attach an event handler
                'This is required to fire event to update total FTE
                AddHandler assignedRole.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue
            Next
        End If

        ' Initialize List
        m_RemovedAppUserAppRoleClinicVMList = New List(Of AppUserAppRoleClinicVM)()

        'Add Event For Dirty Handling
        AddHandler m_AssignedRoles.CollectionChanged, AddressOf OnAssignedRolesCollectionChanged
    End Sub

    ''' <summary>
    ''' The Complete AppUserVM
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AppUserVM As AppUserVM
        Get
            Return m_AppUserVM
        End Get
    End Property
    'TO check if user has permission to add roles in approval process
    Public ReadOnly Property IsRoleStatusColumnEnabled As Boolean
        Get
            ' When approval is not required, the status column shows only if some role is
            ' still "Pending". When approval is required, it always shows.
            If SystemConfiguration.Current.RequireApprovalForUserRoleAssignmentProcess = False Then
                If AssignedRoles.Count <> 0 Then
                    Return (AssignedRoles.Any(Function(x) x.RoleStatus = "Pending"))
                End If
                Return False
            End If

            Return True
        End Get
    End Property
    ''' <summary>
    ''' The User will use this flag to identify if Automated WIC Staff Role FTE Dataload is on/off.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AutomatedWICStaffRoleFTEDataload As Boolean
        Get
            Return SystemConfiguration.Current.AutomatedWICStaffRoleFTEDataload
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            'Notify that this property has changed
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property LocationName As String
        Get
            Return m_LocationName

        End Get
    End Property

    Public ReadOnly Property PersonName As String
        Get
            Return m_AppUserVM.PersonName
        End Get
    End Property

    Public ReadOnly Property UserID As String
        Get
            Return m_AppUserVM.UserName
        End Get
    End Property


    Public Property UnAssignedRoles As ObservableCollection(Of AppRoleWithStatus)
        Get
            'Order Role list by 'Name'
            Dim list = m_UnAssignedRoles.OrderBy(Function(x) x.Name).ToList()
            ' Each get returns a new sorted collection, so changes must go through
            ' m_UnAssignedRoles followed by a property-changed notice.
            Return New ObservableCollection(Of AppRoleWithStatus)(list)
        End Get
        Set(ByVal value As ObservableCollection(Of AppRoleWithStatus))
            m_UnAssignedRoles = value
            'Notify that this property has changed
            RaisePropertyChanged("UnAssignedRoles")
        End Set
    End Property

    Public Property AssignedRoles As ObservableCollection(Of AppUserAppRoleClinicVM)
        Get
            Return m_AssignedRoles
        End Get
        Set(ByVal value As ObservableCollection(Of AppUserAppRoleClinicVM))
            m_AssignedRoles = value
            'Notify that this property has changed
            RaisePropertyChanged("AssignedRoles")
        End Set
    End Property

    Public Property SelectedAssignedRole As AppUserAppRoleClinicVM
        Get
            Return m_SelectedAssignedRole
        End Get
        Set(ByVal value As AppUserAppRoleClinicVM)
            m_SelectedAssignedRole = value
            'Notify that this property has changed
            RaisePropertyChanged("SelectedAssignedRole")
        End Set
    End Property
    ''' <summary>
    ''' This represents the FTE at the current clinic
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentLocationTotalFTE() As Decimal?
        Get
            ' Sum over Decimal? skips Nothing and returns 0 for an empty list. For example,
            ' 0.5, Nothing and 0.25 give 0.75.
            Return AssignedRoles.Select(Function(x) x.FTE).Sum()

        End Get

    End Property
    ''' <summary>
    ''' This Value represent the total of FTE - 1 which means they are over assigned.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FTEOverage As Decimal?
        Get
            ' Example: 0.6 at other locations plus 0.6 here is 1.2, which gives an overage of
            ' 0.2. A total of exactly 1 gives 0.
            If TotalFTEAtAllLocations > 1 Then
                Return (TotalFTEAtAllLocations - 1)
            End If

            Return 0
        End Get
    End Property
    ''' <summary>
    ''' The FTE at other locations used to calculate where the user is at total including this location.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OtherLocationsTotalFTE() As Decimal?
        Get
            Return OtherLocationRolesFTEs.Select(Function(x) x.TotalFTE).Sum()

        End Get

    End Property

    Public ReadOnly Property TotalFTEAtAllLocations As Decimal?
        Get
            ' Both sums return 0 rather than Nothing when empty, so the total always has a
            ' value.
            Return OtherLocationsTotalFTE + CurrentLocationTotalFTE
        End Get
    End Property


    ''' <summary>
    ''' The FTE entered at other locations in the system.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OtherLocationRolesFTEs() As List(Of LocationRoleFTEInformation)
        Get
            Return m_OtherLocationRolesFTEs
        End Get
    End Property
    ''' <summary>
    ''' 'As soon as the property page determines whether it is dirty or not. This will determine the whether the
    '''  page is ready to save or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property PageIsDirty As Boolean
        Get
            ' While a data sync login is active the page always reports dirty. Otherwise the
            ' base flag or any role row's own flag counts.
            If Not IsDataSyncLoginActive Then
                Return MyBase.PageIsDirty OrElse m_AssignedRoles.Any(Function(Role) Role.PageIsDirty = True)
            End If
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Clearing also resets every row's flag; otherwise the getter would still report
            ' dirty.
            If Not value Then
                'To Determine whether a role is Dirty or not
                Dim AsignedRolesList As List(Of AppUserAppRoleClinicVM) = m_AssignedRoles.ToList()

                'Determine if the page is dirty; then reset each item as un-dirty.
                AsignedRolesList.ForEach(Sub(x) x.PageIsDirty = False)
            End If

            'Set the PageIsDirty Flag for whether the page needs to save
            MyBase.PageIsDirty = value

        End Set
    End Property

#Region "Validation"

    ''' <summary>
    ''' 'Attaching Custom Clinic Validation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsRoleSelected() As Boolean
        Get
            If m_UnAssignedRoles IsNot Nothing AndAlso m_UnAssignedRoles.Count > 0 Then
                Return m_UnAssignedRoles.Any(Function(x) x.IsChecked)
            End If

            Return False

        End Get
    End Property
    ''' <summary>
    ''' Total Assigned Roles Count
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AssignedRolesCount() As Integer
        Get
            If m_AssignedRoles IsNot Nothing AndAlso m_AssignedRoles.Count > 0 Then
                Return m_AssignedRoles.Count
            End If

            Return 0
        End Get
    End Property

#End Region
#Region "Popup 1 Command"


    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, AddressOf CanSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupCancel)
        End Get
    End Property

#Region "Commands for assigned and unassigned data grids"

    Public ReadOnly Property AddRoles As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddRoles, AddressOf CanAddRoles)
        End Get
    End Property


    Public ReadOnly Property DeleteAssignedRole As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteAssignedRole, AddressOf CanDeleteAssignedRole)
        End Get
    End Property
#End Region

#End Region

#Region "Object Level Event Handlers"

    Private Sub OnValidateTotalFTEValue()
        'Handle the scenario for when the user may have validation error as they are leaving the page, but 
        'then remove the role from the grid. Which would cause the AssignedRoles grid to still show a validation error.
        'This can only occur when Total FTE > 1
        If TotalFTEAtAllLocations < 1 Then
            ClearValidationErrors("AddNewRoles")
        End If
        If TotalFTEAtAllLocations <= 1 Then
            ClearValidationErrors("AssignedRoles")
        End If
        RaisePropertyChanged("AssignedRoles", "CurrentLocationTotalFTE", "FTEOverage")
    End Sub

    ''' <summary>
    ''' For State role Entry line mostly for handlng dirty flag
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub OnAssignedRolesCollectionChanged(ByVal e As Object, ByVal eventArgs As Specialized.NotifyCollectionChangedEventArgs)
        PageIsDirty = True
    End Sub
    ''' <summary>
    ''' Whether the Custom Validation occurs against the role that is being selected in the UnAssigned Role grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnValidateUnAssignedRoles()
        If IsRoleSelected Then
            ClearValidationErrors("UnAssignedRoles")
        End If
        RaisePropertyChanged("UnAssignedRoles")
    End Sub

#End Region


#Region "Save logic"
    ''' <summary>
    ''' After save take care of UI refresh and other checks
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnSave(ByVal NavigateTo As Object)
        'Validate and Save Data
        If Validate() Then
            If Not Save() Then
                Exit Sub
            End If

            'Clear Popup
            PageIsDirty = False

            PostStatusMessage(StringTable.Clinic.RoleAssociation.InformationalMessages.RoleAssociationSaveSuccess)

            'after save
            If m_NavigatedViaUserSearch Then
                'Trigger refresh of User list when You save on the user search view
                RaiseEvent RefreshUserSearchStaffFTEList(m_AppUserVM.ID, m_AssignedRoles)
                ShowPopup = False
                Exit Sub
            End If

            If m_IsInClinicMode Then
                RaiseEvent RefreshClinicStaffFTEList(m_AppUserVM.ID, m_AssignedRoles)
            Else
                RaiseEvent RefreshLocalAgencyStaffFTEList(m_AppUserVM.ID, m_AssignedRoles)
            End If


        End If
    End Sub

#End Region


#Region "AddRolesUICommand"
    Private Sub OnAddRoles(ByVal Obj As Object)

        Dim RolesToBeAddedList As List(Of AppRoleWithStatus)

        'Clearing Validation before validating.
        ClearValidationErrors("AddNewRoles")

        'Determine if user has made a selection
        If m_UnAssignedRoles IsNot Nothing AndAlso m_UnAssignedRoles.Count > 0 Then
            'If user hasn't checked anything add error 
            If IsRoleSelected = False Then
                AddValidationError("UnAssignedRoles", StringTable.Clinic.RoleAssociation.ValidationErrorMessages.RoleRequired, MessageType.Erratum)
            Else
                RolesToBeAddedList = m_UnAssignedRoles.Where(Function(x) x.IsChecked).ToList()
                ' This check runs once against the total before any role is added, so several
                ' checked roles can be added in one click while the total is below 1. For
                ' example, 0.8 allows the add and 1.0 blocks it.
                If TotalFTEAtAllLocations >= 1 Then
                    AddValidationError("AddNewRoles", StringTable.Clinic.RoleAssociation.ValidationErrorMessages.AddRoleLimit, MessageType.Erratum)
                Else
                    For Each appRoleStatusVM In RolesToBeAddedList
                        'Find if there have been any User Roles that were previously removed and then re-added.

                        Dim appUserRoleAppRoleClinicVM = m_RemovedAppUserAppRoleClinicVMList.SingleOrDefault(Function(x) x.AppRoleID = appRoleStatusVM.ID)

                        If appUserRoleAppRoleClinicVM IsNot Nothing Then
                            'Remove Event Handler that was created when a User Role was removed
                            RemoveHandler appUserRoleAppRoleClinicVM.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue

                            'Add back to Assigned Roles
                            AddHandler appUserRoleAppRoleClinicVM.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue
                            AssignedRoles.Add(appUserRoleAppRoleClinicVM)
                            'Update Roles
                            m_UnAssignedRoles.Remove(appRoleStatusVM)
                            ' Dropping the entry from the removed list keeps Save from
                            ' deleting the record that is assigned again.
                            m_RemovedAppUserAppRoleClinicVMList.Remove(appUserRoleAppRoleClinicVM)
                        Else
                            ' Nothing was found among the removed VM
                            ' So we construct the default VM from scratch
                            Dim appUserRoleAppClinicVM As AppUserAppRoleClinicVM

                            Dim WithSecurtyAccess As Boolean = SecurityManager.HasUpdateAccess(60050, True)

                            ' When approval is required and the user lacks this update right,
                            ' the new role becomes an approval request rather than a direct
                            ' assignment.
                            If SystemConfiguration.Current.RequireApprovalForUserRoleAssignmentProcess AndAlso (WithSecurtyAccess = False) Then
                                Dim ClinicUserApprovals As New AppUserAppRoleClinicApproval()
                                ClinicUserApprovals.AppRole = (From x In m_Roles Where x.ID = appRoleStatusVM.ID).SingleOrDefault()
                                ClinicUserApprovals.AppRoleID = appRoleStatusVM.ID
                                ClinicUserApprovals.AppUser = m_AppUserVM.AppUserModel
                                ClinicUserApprovals.AppUserID = m_AppUserVM.ID
                                ' Only the ID for the current mode is set, so the constructor
                                ' filters (ClinicID or LocalAgencyID HasValue) pick this row
                                ' up again on reload.
                                If m_IsInClinicMode Then
                                    ClinicUserApprovals.ClinicID = m_ClinicID
                                Else
                                    ClinicUserApprovals.LocalAgencyID = m_LocalAgencyID
                                End If
                                ClinicUserApprovals.IsDenied = False
                                appUserRoleAppClinicVM = New AppUserAppRoleClinicVM(ClinicUserApprovals)
                            Else


                                Dim AppUserAppRoleClinic As New AppUserAppRoleClinic()
                                AppUserAppRoleClinic.AppRole = (From x In m_Roles Where x.ID = appRoleStatusVM.ID).SingleOrDefault()
                                AppUserAppRoleClinic.AppRoleID = appRoleStatusVM.ID
                                AppUserAppRoleClinic.AppUser = m_AppUserVM.AppUserModel
                                AppUserAppRoleClinic.AppUserID = m_AppUserVM.ID
                                If m_IsInClinicMode Then
                                    AppUserAppRoleClinic.ClinicID = m_ClinicID
                                Else
                                    AppUserAppRoleClinic.LocalAgencyID = m_LocalAgencyID
                                End If
                                appUserRoleAppClinicVM = New AppUserAppRoleClinicVM(AppUserAppRoleClinic)
                            End If
                            AddHandler appUserRoleAppClinicVM.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue
                            'Add to the Assigned Roles and Remove from the UnAssigned list
                            m_AssignedRoles.Add(appUserRoleAppClinicVM)
                            m_UnAssignedRoles.Remove(appRoleStatusVM)
                            PageIsDirty = True
                        End If

                    Next
                End If

            End If
            'Notify that these properties have changed
            RaisePropertyChanged("AssignedRoles", "UnAssignedRoles", "AssignedRolesCount")

            'Based on if any of roles being searched for are not present then we need to show the validation error summary
            IsValidationErrorSummaryVisible = Not IsValid
        End If

    End Sub

#End Region

#Region "DeleteAssignedRoleCommand"
    Private Sub OnDeleteAssignedRole(ByVal Obj As Object)
        If SelectedAssignedRole IsNot Nothing Then
            ShowMessageBox(StringTable.Clinic.RoleAssociation.PromptMessages.DeleteRole, StringTable.Clinic.RoleAssociation.PromptMessages.DeleteConfirmationTitle, _
                            MessageBoxButton.YesNo, MessageBoxImage.Question, Obj, AddressOf OnClickedYes, False, False)
        End If

    End Sub

    Private Sub OnClickedYes(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' The lookup uses the full role list, so a role missing from the unassigned
            ' choices still resolves when it is removed.
            Dim SelectedAssignedRoleModel = (From x In m_Roles Where x.ID = SelectedAssignedRole.AppRoleID).SingleOrDefault()
            Dim appRoleStatusVM As New AppRoleWithStatus(SelectedAssignedRoleModel)
            'Hook up Event Handler
            AddHandler appRoleStatusVM.ValidateUnAssignedRoles, AddressOf OnValidateUnAssignedRoles
            'Add them to the unassigned list
            m_UnAssignedRoles.Add(appRoleStatusVM)
            If SelectedAssignedRole IsNot Nothing Then
                'If both of these are present it means that the user role association has previously existed
                Dim ClinicUserRole = SelectedAssignedRole.AppUserAppRoleClinic
                Dim AppUserApprovals = SelectedAssignedRole.AppUserAppRoleClinicApproval

                ' Only rows with a stored record (ID > 0) are remembered for deletion. A row
                ' added and removed in the same session has nothing to delete and is simply
                ' dropped.
                If (ClinicUserRole IsNot Nothing AndAlso ClinicUserRole.ID > 0) OrElse (AppUserApprovals IsNot Nothing AndAlso AppUserApprovals.ID > 0) Then
                    m_RemovedAppUserAppRoleClinicVMList.Add(SelectedAssignedRole)
                End If
                AssignedRoles.Remove(SelectedAssignedRole)
            End If

            'Notify that these properties have changed
            RaisePropertyChanged("AssignedRoles", "UnAssignedRoles", "AssignedRolesCount")
            ' This re-runs the FTE check so errors raised before the removal clear once the
            ' total falls back to 1 or below.
            OnValidateTotalFTEValue()
        End If

    End Sub

#End Region

#Region "Interface Implementation"

    ''' <summary>
    ''' All errors are cleared first, including the add and selection errors, so only the
    ''' overage rule can fail a save.
    ''' </summary>
    Public Function Validate() As Boolean
        ClearAllValidationErrors()
        ' Example: 0.7 elsewhere plus 0.4 here gives 1.1, an overage of 0.1, which blocks the
        ' save.
        If FTEOverage > 0 Then
            AddValidationError("AssignedRoles", StringTable.Clinic.RoleAssociation.ValidationErrorMessages.InValidFTEValue, MessageType.Erratum)
        End If
        RaisePropertyChanged("UnAssignedRoles")
        IsValidationErrorSummaryVisible = Not IsValid

        Return IsValid

    End Function

    ''' <summary>
    ''' Perform Save of User Role associated data.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save() As Boolean

        Dim SaveStatus As Boolean = True
        'There are only records to delete a ClinicUserApproval record is delete not required approval.
        ''Get the list of AppUserAppRoleClinics to be deleted
        Dim DeleteAppUserAppRoleClinicsList As List(Of AppUserAppRoleClinic) =
             (From Staff In m_RemovedAppUserAppRoleClinicVMList Where Staff.AppUserAppRoleClinic IsNot Nothing
                 Select Staff.AppUserAppRoleClinic).ToList()

        Dim DeleteAppUserAppRoleClinicApprovalsList As List(Of AppUserAppRoleClinicApproval) = (From Staff In m_RemovedAppUserAppRoleClinicVMList Where Staff.AppUserAppRoleClinicApproval IsNot Nothing Select Staff.AppUserAppRoleClinicApproval).ToList()

        If DeleteAppUserAppRoleClinicsList IsNot Nothing AndAlso DeleteAppUserAppRoleClinicsList.Count > 0 Then
            AppUserAppRoleClinic.DeleteAppUserAppRoleClinics(DeleteAppUserAppRoleClinicsList)
        End If

        'Create the Save Lists to override current assigned roles
        Dim SaveAppUserAppRoleClinicsList As List(Of AppUserAppRoleClinic) =
              (From Staff In m_AssignedRoles Where Staff.AppUserAppRoleClinic IsNot Nothing
                  Select Staff.AppUserAppRoleClinic).ToList()
        Dim SaveAppUserAppRoleClinicApprovalsList As List(Of AppUserAppRoleClinicApproval) = (From Staff In m_AssignedRoles Where Staff.AppUserAppRoleClinicApproval IsNot Nothing Select Staff.AppUserAppRoleClinicApproval).ToList()


        If SaveAppUserAppRoleClinicsList Is Nothing Then
            'Set the list to blank to prevent errors
            SaveAppUserAppRoleClinicsList = New List(Of AppUserAppRoleClinic)()
        End If

        If DeleteAppUserAppRoleClinicApprovalsList Is Nothing Then
            'Set the list to blank to prevent errors 
            DeleteAppUserAppRoleClinicApprovalsList = New List(Of AppUserAppRoleClinicApproval)()

        End If

        ' With the update right, or when approval is not required, existing approval rows (ID
        ' <> 0) are turned into assignments. Each approval is queued for deletion and a copy
        ' is queued for saving as an AppUserAppRoleClinic.
        If SecurityManager.HasUpdateAccess(60050, True) OrElse (SystemConfiguration.Current.RequireApprovalForUserRoleAssignmentProcess = False) Then

            If SaveAppUserAppRoleClinicApprovalsList IsNot Nothing AndAlso SaveAppUserAppRoleClinicApprovalsList.Count > 0 Then
                For Each ClinicApproval As AppUserAppRoleClinicApproval In SaveAppUserAppRoleClinicApprovalsList
                    Dim ClinicRole As New AppUserAppRoleClinic()
                    'Create a copy of the approved role so it can be saved as an assigned role
                    ClinicRole.AppRole = ClinicApproval.AppRole
                    ClinicRole.AppRoleID = ClinicApproval.AppRoleID
                    ClinicRole.AppUserID = ClinicApproval.AppUserID
                    ClinicRole.LocalAgencyID = ClinicApproval.LocalAgencyID
                    ClinicRole.ClinicID = ClinicApproval.ClinicID
                    ClinicRole.FTE = ClinicApproval.FTE
                    'We should only Save Records direct for the Update Process so Clinic Role should not be created when it's 
                    'Just a new role being assigned.
                    If ClinicApproval.ID <> 0 Then
                        DeleteAppUserAppRoleClinicApprovalsList.Add(ClinicApproval)
                        SaveAppUserAppRoleClinicsList.Add(ClinicRole)
                    End If
                Next
                ' Clearing here means approvals with ID 0 are neither turned into assignments
                ' nor saved as approvals, and the approval save below has nothing to save.
                SaveAppUserAppRoleClinicApprovalsList.Clear()

            End If
        End If

        If DeleteAppUserAppRoleClinicApprovalsList IsNot Nothing AndAlso DeleteAppUserAppRoleClinicApprovalsList.Count > 0 Then
            AppUserAppRoleClinicApproval.DeleteAppUserAppRoleClinicApprovals(DeleteAppUserAppRoleClinicApprovalsList)
        End If

        'At this point remove the current items from the assigned roles so duplicates are not created.
        m_AssignedRoles.Clear()


        If SaveAppUserAppRoleClinicsList IsNot Nothing AndAlso SaveAppUserAppRoleClinicsList.Count > 0 Then

            'We must use IDs so the newly assgned Roles can be removed/ deleted later if needed
            Dim SaveAppUserAppRoleClinicIDs As List(Of Integer) = AppUserAppRoleClinic.SaveOrUpdateAppUserAppRoleClinics(SaveAppUserAppRoleClinicsList)

            For counter As Integer = 0 To SaveAppUserAppRoleClinicsList.Count - 1
                SaveAppUserAppRoleClinicsList(counter).ID = SaveAppUserAppRoleClinicIDs(counter)
                Dim clinicAppRole As New AppUserAppRoleClinicVM(SaveAppUserAppRoleClinicsList(counter))
                AddHandler clinicAppRole.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue
                m_AssignedRoles.Add(clinicAppRole)

            Next

        End If
        'Add Save/Update Approval 
        'Add Save for Approval Roles if not high level access
        If SecurityManager.HasUpdateAccess(60050, True) = False Then
            If SaveAppUserAppRoleClinicApprovalsList IsNot Nothing AndAlso SaveAppUserAppRoleClinicApprovalsList.Count > 0 Then
                Dim ApprovaltatusMessage As List(Of UpdateRecordStatusMessage) = AppUserAppRoleClinicApproval.SaveOrUpdateAppUserAppRoleClinicApprovals(SaveAppUserAppRoleClinicApprovalsList)
                For counter As Integer = 0 To SaveAppUserAppRoleClinicApprovalsList.Count - 1
                    ' Only approvals that saved successfully get their RecordId. A failed
                    ' approval stays in the grid unsaved and the save reports failure.
                    If ApprovaltatusMessage(counter).Success Then
                        SaveAppUserAppRoleClinicApprovalsList(counter).ID = ApprovaltatusMessage(counter).RecordId
                    Else
                        SaveStatus = False
                    End If
                    Dim clinicAppRole As New AppUserAppRoleClinicVM(SaveAppUserAppRoleClinicApprovalsList(counter))
                    AddHandler clinicAppRole.ValidateTotalFTEValue, AddressOf OnValidateTotalFTEValue
                    m_AssignedRoles.Add(clinicAppRole)
                Next

            End If

        End If

        ' Initialize List
        m_RemovedAppUserAppRoleClinicVMList = New List(Of AppUserAppRoleClinicVM)()

        'Notify that this Property Changed
        RaisePropertyChanged("AssignedRoles")

        'Check if User Role Assignment is Self Assignment
        If AppUser.LocationContext = LocationContext.Clinic AndAlso AppUser.SelectedClinicLocation.ID = m_ClinicID Then
            'Add to AppUser VM
            If m_AssignedRoles.Count > 0 Then
                AppUser.SelectedClinicLocation.AddOrUpdateWICStaff(m_AppUserVM.AppUserModel)
            Else

                AppUser.SelectedClinicLocation.DeleteWICStaff(m_AppUserVM.AppUserModel)
            End If

        End If

        'If the user has assigned or unassigned roles for themselves - persist the changes into the shared AppUser instance.
        If AppUser.LoggedInUser.ID = m_AppUserVM.ID Then
            AppUser.LoggedInUser.UpdateAppUserRolesClinic()
        End If

        Return SaveStatus
    End Function

    ''' <summary>
    ''' This will Return all Validation Error from VM as well as its child VM
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim ErrorList = MyBase.ValidationErrors
            ' Only the errors of the first invalid role are added to the summary.
            Dim AssignedRole = m_AssignedRoles.Where(Function(x) x.IsValid = False).FirstOrDefault()
            If AssignedRole IsNot Nothing Then
                ErrorList = ErrorList.Concat(AssignedRole.ValidationErrors)
            End If
            Return ErrorList
        End Get
    End Property


#End Region

#Region "Cancel Popup"
    Private Sub OnPopupCancel(ByVal param As Object)
        ' A clean page closes at once through the same handler as a No answer.
        If (PageIsDirty) Then
            ' Deletion happens only in OnClickedYes after the user confirms.
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
            Return
        End If

        OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If (Param.Result = MessageBoxResult.Yes) Then
            BPSaveCommand.Execute(Nothing)
            If IsValid AndAlso Not MyBase.PageIsDirty Then
                Me.ShowPopup = False
            End If
        ElseIf (Param.Result = MessageBoxResult.No) Then
            ' No discards the session: flags are reset and the popup closes without reverting
            ' the collections.
            Me.PageIsDirty = False
            Me.ShowPopup = False
        End If
        'Other values result in the message box canceling
    End Sub

#End Region

#Region "CanExecute"

    Private Function CanDeleteAssignedRole(ByVal ParamObj As Object) As Boolean
        Return Not PageIsReadOnly
    End Function

    Private Function CanAddRoles(ByVal paramObj As Object) As Boolean
        Return Not PageIsReadOnly
    End Function

    Private Function CanSave(ByVal ParamObj As Object) As Boolean
        Return Not Me.PageIsReadOnly
    End Function

#End Region

#Region "LocationRoleFTEInformation"
    ''' <summary>
    ''' An easy way to surface information where other roles are entered to help the user enter this information.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LocationRoleFTEInformation
        Inherits ViewModelBase
        Private m_LocationName As String
        Private m_Roles As List(Of AppUserAppRoleClinicVM)
        Private m_TotalFTE As Nullable(Of Decimal)

        ''' <summary>
        ''' Names the location for display. A state or local agency not found gives a Nothing
        ''' name. Clinics are looked up directly by ID.
        ''' </summary>
        Public Sub New(ByVal Roles As List(Of AppUserAppRoleClinicVM), ByVal LocationContext As LocationContext, ByVal ID As Integer)
            m_Roles = Roles
            If LocationContext = Tormevo.Model.LocationContext.State Then
                m_LocationName = Tormevo.Model.Clinic.GetAllStateAgencies.Where(Function(x) x.ID = ID).Select(Function(x) x.DisplayName).FirstOrDefault()
            ElseIf LocationContext = Tormevo.Model.LocationContext.LocalHealthAgency Then
                m_LocationName = Tormevo.Model.Clinic.GetAllLocalAgencies.Where(Function(x) x.ID = ID).Select(Function(x) x.DisplayName).FirstOrDefault()
            Else
                m_LocationName = Tormevo.Model.Clinic.GetClinicByID(ID).DisplayName
            End If
        End Sub

        ''' <summary>
        ''' Roles at this location for this user
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Roles As List(Of AppUserAppRoleClinicVM)
            Get
                Return m_Roles

            End Get

        End Property
        ''' <summary>
        ''' The name of the location that the roles belongs to.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LocationName As String
            Get
                Return m_LocationName

            End Get

        End Property

        ''' <summary>
        ''' The Total FTE for this location for all of the roles the user belongs to.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TotalFTE As Decimal?
            Get
                ' This is computed on every get, so FTE edits on these rows show without a
                ' notice. Nothing values are skipped.
                Return (From role In Roles Select role.FTE).Sum()
            End Get
        End Property

    End Class

#End Region

#Region "AppRoleWithStatus Class"
    ''' <summary>
    ''' Copies only the name and ID of a role so it can be checked in the unassigned grid.
    ''' </summary>
    Public Class AppRoleWithStatus
        Inherits ViewModelBase

        Private m_Name As String
        Private m_IsChecked As Boolean = False
        Private m_ID As Integer

        Public Event ValidateUnAssignedRoles()

        Public Sub New(ByVal AppRole As AppRole)
            m_Name = AppRole.Name
            m_ID = AppRole.ID
        End Sub


        Public Property IsChecked As Boolean
            Get
                Return m_IsChecked
            End Get
            Set(ByVal value As Boolean)
                m_IsChecked = value
                ' This is raised only on check, so unchecking never adds an error. The "role
                ' required" error is added only when Add is pressed.
                If value Then
                    'Notify that the Event that One of the Roles remain selected.
                    RaiseEvent ValidateUnAssignedRoles()
                End If

                'Notify that this property has changed
                RaisePropertyChanged("IsChecked")
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property ID() As Integer
            Get
                Return m_ID
            End Get

        End Property

    End Class
#End Region

End Class
