''' <summary>
''' Popup that adds or edits an application role; OnRoleAddedOrUpdated hands the saved role to
''' the role maintenance screen.
''' </summary>
Public Class RoleDetails
    Inherits ViewModelBase

    Public Event OnRoleAddedOrUpdated(ByVal Role As Model.AppRole)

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
End Class
