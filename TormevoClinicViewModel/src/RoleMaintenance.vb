' Drives a role maintenance screen. The constructor loads the application roles, sorted by name,
' into an observable list of AppRoleVM wrappers. The add and edit commands open a RoleDetails
' popup, while delete asks for confirmation first. Add and edit follow one path: each builds a
' fresh RoleDetails, gives it the same MessageBoxVM as this view model, and subscribes OnRoleAdded
' to its OnRoleAddedOrUpdated event so the list is reloaded afterwards. Deletion runs in two steps
' and the confirmation callback acts on SelectedRole, so the selection must still point at the
' role named in the prompt when the user answers.
Option Explicit On
Option Strict On
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Public Class RoleMaintenance
    Inherits ViewModelBase

    Private m_Name As String
    Private m_IsActive As Boolean
    Private m_RoleDetails As RoleDetails
    Private m_AddRoleDetails As RoleDetails
    Private m_EditRoleDetails As RoleDetails
#Region " Properties "
    ''' <summary>
    ''' Assigning Roles replaces the whole collection and raises change notification, so bound views
    ''' pick up the new list; OnRoleAdded depends on this to refresh the screen.
    ''' </summary>
    Private m_Roles As New ObservableCollection(Of AppRoleVM)
    Public Property Roles As ObservableCollection(Of AppRoleVM)
        Get
            Return m_Roles
        End Get
        Set(ByVal value As ObservableCollection(Of AppRoleVM))
            m_Roles = value
            RaisePropertyChanged("Roles")
        End Set
    End Property

    Private m_SelectedIndex As Integer = 0
    Public Property SelectedIndex As Integer
        Get
            Return m_SelectedIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedIndex = value
            RaisePropertyChanged("SelectedIndex")
        End Set
    End Property

    Private m_SelectedRole As AppRoleVM
    Public Property SelectedRole As AppRoleVM
        Get
            Return m_SelectedRole
        End Get
        Set(ByVal value As AppRoleVM)
            m_SelectedRole = value
            RaisePropertyChanged("SelectedRole")
        End Set
    End Property

    Private m_CanDelete As Boolean
    Public Property RoleDetails As RoleDetails
        Get
            Return m_RoleDetails
        End Get
        Set(ByVal value As RoleDetails)
            m_RoleDetails = value
            RaisePropertyChanged("RoleDetails")
        End Set
    End Property

    Public Property AddRoleDetails As RoleDetails
        Get
            Return m_AddRoleDetails
        End Get
        Set(ByVal value As RoleDetails)
            m_AddRoleDetails = value
            RaisePropertyChanged("AddRoleDetails")
        End Set
    End Property

    Public Property EditRoleDetails As RoleDetails
        Get
            Return m_EditRoleDetails
        End Get
        Set(ByVal value As RoleDetails)
            m_EditRoleDetails = value
            RaisePropertyChanged("EditRoleDetails")
        End Set
    End Property
    Private m_IsAddRoleVisible As Boolean = True
    Public Property IsAddRoleVisible As Boolean
        Get
            Return m_IsAddRoleVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsAddRoleVisible = value
        End Set
    End Property


#End Region 'Properties
#Region " Constructor "
    Public Sub New()

        ' Each AppRole from SecurityModule is wrapped in an AppRoleVM after sorting by Name;
        ' OnRoleAdded runs the same query, so the list keeps this order after every reload.
        Me.Roles = (New ObservableCollection(Of AppRoleVM)(From Role In SecurityModule.GetAppRoles.OrderBy(Function(x) x.Name) Select New AppRoleVM(Role)))
        ListenforErrorChanges = True
        HelpLink = Help.Role_Maintenance
    End Sub
#End Region 'Constructor
#Region " Commands "
    ''' <summary>
    ''' Add a Role
    ''' </summary>
    Public ReadOnly Property AddRoleCommand() As ICommand
        Get
            ' A new RelayCommand is built on every read; its can-execute delegate checks access
            ' when it is evaluated. Add checks HasAccess, while edit and delete check
            ' HasUpdateAccess, all against the same code.
            Return New RelayCommand(AddressOf OnAddRole, Function() SecurityManager.HasAccess(70009))
        End Get
    End Property
    ''' <summary>
    ''' Edit a Role
    ''' </summary>
    Public ReadOnly Property EditRoleCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditRole, Function() SecurityManager.HasUpdateAccess(70009))
        End Get
    End Property
    ''' <summary>
    ''' Delete a Role
    ''' </summary>
    Public ReadOnly Property DeleteRoleCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteRole, Function() SecurityManager.HasUpdateAccess(70009))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region 'Commands

#Region " Event Handlers "

    Private Sub OnAddRole(ByVal Param As Object)
        RoleDetails = New RoleDetails
        RoleDetails.ShowPopup = True
        ' One MessageBoxVM instance is shared by this view model and the popup, so messages raised
        ' by either appear in the same box.
        Dim objDetails = New MessageBoxVM
        Me.MessageBoxVM = objDetails
        RoleDetails.MessageBoxVM = objDetails
        ' OnRoleAdded receives the event for both new and changed roles and simply reloads the
        ' list.
        AddHandler RoleDetails.OnRoleAddedOrUpdated, AddressOf OnRoleAdded

    End Sub

    Private Sub OnEditRole(ByVal Param As Object)

        ' The popup is built from SelectedRole, so a role must be selected before editing; unlike
        ' add, the edit popup is also given the permission code.
        RoleDetails = New RoleDetails(SelectedRole)
        RoleDetails.AppPermissionCode = 70009
        RoleDetails.ShowPopup = True
        Dim objDetails = New MessageBoxVM
        Me.MessageBoxVM = objDetails
        RoleDetails.MessageBoxVM = objDetails
        AddHandler RoleDetails.OnRoleAddedOrUpdated, AddressOf OnRoleAdded

    End Sub

    Private Sub OnDeleteRole(ByVal Param As Object)
        ' A parameter that is not an AppRoleVM is ignored, with no prompt shown.
        If TypeOf Param Is AppRoleVM Then

            ' Only the name from the parameter is used, to fill the confirmation text; the
            ' deletion itself reads SelectedRole.
            Dim objBody As String = CType(Param, AppRoleVM).Name
            ShowMessageBox(String.Format(StringTable.RoleMaintenance.InformationalMessages.DeleteConfirmation,
                                     objBody),
                           "Delete Confirmation",
                           MessageBoxButton.YesNo,
                           MessageBoxImage.Question,
                           AddressOf OnDeleteConfirmation,
                           False)
        End If
    End Sub

    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' A plain AppRole copied field by field from SelectedRole is what DeleteAppRole runs
            ' on.
            Dim objRole = New AppRole
            objRole.ID = SelectedRole.ID
            objRole.IsActive = SelectedRole.IsActive
            objRole.IsStateRole = SelectedRole.IsStateRole
            objRole.Name = SelectedRole.Name
            Dim blnDeleteResult As Boolean = objRole.DeleteAppRole

            ' Only on success is the wrapper removed from Roles; on failure the list is unchanged
            ' and the failure is posted as an informational status message.
            If blnDeleteResult Then
                Roles.Remove(SelectedRole)
                PostStatusMessage(String.Format(StringTable.RoleMaintenance.InformationalMessages.DeleteSuccess,
                                             objRole.Name),
                              StatusMessageTypeEnum.Informational)
                RaisePropertyChanged("Roles")
            Else
                PostStatusMessage(String.Format(StringTable.RoleMaintenance.InformationalMessages.DeleteFail,
                                      objRole.Name),
                       StatusMessageTypeEnum.Informational)
            End If
        End If
    End Sub
    Private Sub OnCancel(ByVal Param As Object)
        ' Publishes NavigationManagerNavigateBackEvent with no payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub


    Private Sub OnRoleUpdated(ByVal Role As AppRole)
        ' Single requires exactly one wrapper with the role's ID and throws when there are none or
        ' several; the matching item is updated in place instead of the list being reloaded.
        With (From _Item In Roles Where _Item.ID = Role.ID Select _Item).Single
            .Name = Role.Name
            .IsActive = Role.IsActive
            .IsStateRole = Role.IsStateRole
        End With
        RaisePropertyChanged("Roles")
    End Sub
    Private Sub OnRoleAdded(ByVal Role As AppRole)
        ' The Role argument is not used; the list is rebuilt from SecurityModule.GetAppRoles, so
        ' added or renamed roles appear in name order.
        Me.Roles = (New ObservableCollection(Of AppRoleVM)(From Role1 In SecurityModule.GetAppRoles.OrderBy(Function(x) x.Name) Select New AppRoleVM(Role1)))
    End Sub

#End Region 'Event Handlers

End Class
