''' <summary>
''' Popup that resets the password of a vendor portal user.
''' </summary>
Public Class VendorPortalUserPasswordResetPopup
    Inherits ViewModelBase

    Public Event ResetButtonPressed()
    Public Event CancelButtonPressed()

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
