''' <summary>
''' Holds one row of a grid of portal users as bindable properties. Each setter stores its value and
''' then calls RaisePropertyChanged with the property's name, so bound views refresh. CanActivate
''' and CanDeactivate also notify for the read-only CanActivateOrDeactivate, which is computed from
''' them. The activate, deactivate and reset-password flags start as True, while the archive flag
''' starts as False.
''' </summary>
Public Class VendorPortalUsersGrid
    Inherits ViewModelBase

    Public Property AppUserID As Integer
        Get
            Return m_AppUserID
        End Get
        Set(value As Integer)
            m_AppUserID = value
            RaisePropertyChanged("AppUserID")
        End Set
    End Property
    Private m_AppUserID As Integer

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property
    Private m_Name As String

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(value As String)
            m_UserName = value
            RaisePropertyChanged("UserName")
        End Set
    End Property
    Private m_UserName As String

    ''' <summary>
    ''' Kept as text and passed to the view without any date parsing or formatting here.
    ''' </summary>
    Public Property LastSignOnDate As String
        Get
            Return m_LastSignOnDate
        End Get
        Set(value As String)
            m_LastSignOnDate = value
            RaisePropertyChanged("LastSignOnDate")
        End Set
    End Property
    Private m_LastSignOnDate As String

    Public Property Status As String
        Get
            Return m_Status
        End Get
        Set(value As String)
            m_Status = value
            RaisePropertyChanged("Status")
        End Set
    End Property
    Private m_Status As String

    ''' <summary>
    ''' The notification name must match the public property name, not the name of its backing
    ''' field, or bindings will not refresh.
    ''' </summary>
    Public Property EnabledButtonText As String
        Get
            Return m_EnableButtonText
        End Get
        Set(value As String)
            m_EnableButtonText = value
            RaisePropertyChanged("EnabledButtonText")
        End Set
    End Property
    Private m_EnableButtonText As String

    Public Property Notify As Boolean
        Get
            Return m_Notify
        End Get
        Set(value As Boolean)
            m_Notify = value
            RaisePropertyChanged("Notify")
        End Set
    End Property
    Private m_Notify As Boolean

    Public Property IsArchived As Boolean
        Get
            Return m_IsArchived
        End Get
        Set(value As Boolean)
            m_IsArchived = value
            RaisePropertyChanged("IsArchived")
        End Set
    End Property
    Private m_IsArchived As Boolean

    Public Property CanActivate As Boolean
        Get
            Return m_CanActivate
        End Get
        Set(value As Boolean)
            m_CanActivate = value
            ' Also notifies CanActivateOrDeactivate, because that property has no setter of its
            ' own. Without this, a binding to it would keep showing its old value.
            RaisePropertyChanged("CanActivate", "CanActivateOrDeactivate")
        End Set
    End Property
    Private m_CanActivate As Boolean = True

    Public Property CanDeactivate As Boolean
        Get
            Return m_CanDeactivate
        End Get
        Set(value As Boolean)
            m_CanDeactivate = value
            RaisePropertyChanged("CanDeactivate", "CanActivateOrDeactivate")
        End Set
    End Property
    Private m_CanDeactivate As Boolean = True

    ''' <summary>
    ''' True unless both flags are False. For example, CanActivate False and CanDeactivate True
    ''' gives True, while False and False gives False.
    ''' </summary>
    Public ReadOnly Property CanActivateOrDeactivate As Boolean
        Get
            Return m_CanDeactivate OrElse m_CanActivate
        End Get
    End Property

    Public Property CanArchive As Boolean
        Get
            Return m_CanArchive
        End Get
        Set(value As Boolean)
            m_CanArchive = value
            RaisePropertyChanged("CanArchive")
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other permission flags, this one starts as False until a caller sets it.
    ''' </summary>
    Private m_CanArchive As Boolean

    Public Property CanResetPassword As Boolean
        Get
            Return m_CanResetPassword
        End Get
        Set(value As Boolean)
            m_CanResetPassword = value
            RaisePropertyChanged("CanResetPassword")
        End Set
    End Property
    ''' <summary>
    ''' Starts as True, so reset is offered unless a caller turns it off.
    ''' </summary>
    Private m_CanResetPassword As Boolean = True

End Class
