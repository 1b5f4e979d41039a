' Wraps one AppPermission model so that views can bind to it. ID, NavModuleID, Description and
' AppPermissionParentID are read-only and read straight from the wrapped model, so they need a
' non-null model from the constructor or the AppPermission setter. Name is the one editable value,
' and it is kept in the view model rather than the model.
Imports Tormevo.Model
Public Class AppPermissionVM
    Inherits ViewModelBase


    Private m_AppPermission As AppPermission

    Private m_Name As String


#Region "Properties"

    Public Property AppPermission() As AppPermission
        Get
            Return m_AppPermission
        End Get
        Set(ByVal value As AppPermission)
            m_AppPermission = value
        End Set
    End Property


    Public ReadOnly Property ID() As Integer
        Get
            Return m_AppPermission.ID
        End Get

    End Property


    Public ReadOnly Property NavModuleID() As Integer?
        Get
            Return m_AppPermission.NavModuleID
        End Get

    End Property


    Public ReadOnly Property Description() As String
        Get
            Return m_AppPermission.Description
        End Get

    End Property


    ''' <summary>
    ''' Name is stored only in m_Name and is never written to the wrapped AppPermission. It is also
    ''' the only property here that raises PropertyChanged, so a view sees no refresh when the
    ''' AppPermission property is swapped.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set

    End Property


    Public ReadOnly Property AppPermissionParentID() As Integer?
        Get
            Return m_AppPermission.AppPermissionParentID
        End Get

    End Property



#End Region 'Properties

#Region " Constructor "


    Public Sub New(ByVal _AppPermission As AppPermission)
        m_AppPermission = _AppPermission
    End Sub

#End Region 'Constructor


End Class
