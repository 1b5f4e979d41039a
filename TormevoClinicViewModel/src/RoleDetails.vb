''' <summary>
''' Popup that adds or edits an application role; OnRoleAddedOrUpdated hands the saved role to
''' the role maintenance screen.
''' </summary>
Public Class RoleDetails
    Inherits ViewModelBase

    Public Event OnRoleAddedOrUpdated(ByVal Role As Model.AppRole)

    Private m_Role As Model.AppRole

    ''' <summary>A new, active role.</summary>
    Public Sub New()
        m_Role = New Model.AppRole With {.IsActive = True}
    End Sub

    ''' <summary>Edits the role of the row; the row's model is changed only when the popup saves.</summary>
    Public Sub New(ByVal Role As AppRoleVM)
        m_Role = New Model.AppRole With {.ID = Role.Asset.ID, .Name = Role.Asset.Name, .IsActive = Role.Asset.IsActive, .IsStateRole = Role.Asset.IsStateRole, .AppPermissions = Role.Asset.AppPermissions}
    End Sub

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property IsNewRole As Boolean
        Get
            ' The parameterless constructor leaves ID at its default of 0, so 0 marks a role that
            ' has not been saved yet.
            Return m_Role.ID = 0
        End Get
    End Property

    Public Property Name As String
        Get
            Return m_Role.Name
        End Get
        Set(value As String)
            m_Role.Name = value
            ' Every setter marks the page dirty, even when the new value equals the old one.
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property IsActive As Boolean
        Get
            Return m_Role.IsActive
        End Get
        Set(value As Boolean)
            m_Role.IsActive = value
            PageIsDirty = True
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public Property IsStateRole As Boolean
        Get
            Return m_Role.IsStateRole
        End Get
        Set(value As Boolean)
            m_Role.IsStateRole = value
            PageIsDirty = True
            RaisePropertyChanged("IsStateRole")
        End Set
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            ' A new command is built on each read, and Save is enabled only while the user has
            ' update access for AppPermissionCode.
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(AppPermissionCode, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Cancel only hides the popup, so no event is raised and edits stay in this instance's
            ' m_Role.
            Return New RelayCommand(Sub() ShowPopup = False)
        End Get
    End Property

    ''' <summary>
    ''' A role needs a name no other role has (any case).
    ''' </summary>
    Public Function ValidateRole() As Boolean
        ' Old Name errors are cleared first so that a corrected name does not keep a stale
        ' message.
        ClearValidationErrors("Name")
        If String.IsNullOrWhiteSpace(Name) Then
            AddValidationError("Name", "Please enter the role name.", MessageType.Erratum)
        ElseIf Model.AppRole.GetAllAppRoles().Any(Function(_R) _R.ID <> m_Role.ID AndAlso String.Equals(_R.Name, Name.Trim(), StringComparison.OrdinalIgnoreCase)) Then
            AddValidationError("Name", "A role of that name already exists.", MessageType.Erratum)
        End If
        ' Raising Name makes the bound field query its validation errors again.
        RaisePropertyChanged("Name")
        Return IsValid
    End Function

    Private Sub OnSave(ByVal Param As Object)
        If Not ValidateRole() Then Return
        ' The name is trimmed only after validation, so the stored name matches the form that was
        ' checked for duplicates.
        m_Role.Name = m_Role.Name.Trim()
        m_Role.SaveAppRole()
        PageIsDirty = False
        ShowPopup = False
        ' The event is raised after the save and after the popup closes, so listeners receive the
        ' role as saved.
        RaiseEvent OnRoleAddedOrUpdated(m_Role)
    End Sub
End Class
