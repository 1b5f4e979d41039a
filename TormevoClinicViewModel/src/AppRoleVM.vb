' Presents one AppRole model to views and builds the full role list for display. The editable
' properties write through to the wrapped role and raise change notifications. UsersExist reports
' whether the role is in use, either by assigned users or by a generic staff role that references
' its ID. The staff-role lookup is cached per instance, but the user count is queried again on
' every read.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Utility

Public Class AppRoleVM
    Inherits ViewModelBase

    ''' <summary>
    ''' The field starts as a fresh AppRole, but the constructor always replaces it with the passed
    ''' role.
    ''' </summary>
    Private m_Role As New AppRole


#Region "Properties"

    Public Property Asset() As AppRole
        Get
            Return m_Role
        End Get
        Set(ByVal value As AppRole)
            m_Role = value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return m_Role.ID
        End Get
        Set(ByVal value As Integer)
            m_Role.ID = value
            RaisePropertyChanged("ID")
        End Set

    End Property


    Public Property Name() As String
        Get
            Return m_Role.Name
        End Get
        Set(ByVal value As String)
            m_Role.Name = value
            RaisePropertyChanged("Name")
        End Set

    End Property

    Public Property IsActive() As Boolean
        Get
            Return m_Role.IsActive
        End Get
        Set(ByVal value As Boolean)
            m_Role.IsActive = value
            RaisePropertyChanged("IsActive")
        End Set

    End Property


    Public Property IsStateRole() As Boolean
        Get
            Return m_Role.IsStateRole
        End Get
        Set(ByVal value As Boolean)
            m_Role.IsStateRole = value
            RaisePropertyChanged("IsStateRole")
        End Set

    End Property


    ''' <summary>
    ''' This is derived from IsActive only, and it is not re-notified when IsActive changes.
    ''' </summary>
    Public ReadOnly Property Status() As String
        Get
            Return If(IsActive, "Active", "Inactive")
        End Get
    End Property

    ''' <summary>
    ''' This runs a model query on every read, so a view bound to it pays for a lookup each time it
    ''' refreshes.
    ''' </summary>
    Public ReadOnly Property AssignedUsersCount() As Integer
        Get
            Return Model.InventorySurvey.GetAppUsersByRole(ID).Count
        End Get
    End Property

    Public ReadOnly Property UsersExist() As Boolean
        Get
            ' The non-short-circuit Or evaluates both sides, so the user query and the staff-role
            ' check both run even when users are found.
            If AssignedUsersCount > 0 Or IsInUseForGenericStaffRoles() Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


#End Region


#Region " Constructor "

    Public Sub New(ByVal _Role As AppRole)
        m_Role = _Role
    End Sub

#End Region 'Constructor

#Region " Methods "

    ''' <summary>
    ''' Loads every AppRole from the model and wraps each one in a new AppRoleVM, keeping the
    ''' model's order. Each call returns a fresh collection.
    ''' </summary>
    Public Shared Function GetAllAppRoles() As ThreadSafeObservableCollection(Of AppRoleVM)
        Dim modelAppRoles As IList(Of AppRole)
        modelAppRoles = AppRole.GetAllAppRoles

        Dim VMList As New ThreadSafeObservableCollection(Of AppRoleVM)
        For Each appRoleModel In modelAppRoles
            VMList.Add(New AppRoleVM(appRoleModel))
        Next
        Return VMList
    End Function


    Private Function IsInUseForGenericStaffRoles() As Boolean
        ' A Static local in an instance method is kept separately for each instance. The
        ' staff-role list is therefore fetched only on the first call, and every later call
        ' returns the cached answer, even if ID has changed since.
        Static isInUse As Boolean? = Nothing
        Dim GenericStaffRoles As List(Of Model.GenericStaffRole)
        If isInUse.HasValue Then
            Return isInUse.Value
        Else
            ' The lookup is made with a clinic ID of -1. The loop stops at the first staff role
            ' whose AppRoleID equals this role's ID.
            GenericStaffRoles = DataServicesFactory.GetAppointmentDataService().GetGenericStaffRolesByClinicID(-1)
            isInUse = False
            For Each staffRole In GenericStaffRoles
                If staffRole.AppRoleID = Me.ID Then
                    isInUse = True
                    Exit For
                End If
            Next
            Return isInUse.Value
        End If
    End Function

#End Region 'Methods

End Class
