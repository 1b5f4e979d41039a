''' <summary>
''' Popup that adds a vendor portal user for a vendor or corporation.
''' </summary>
Public Class VendorPortalAddUserPopup
    Inherits ViewModelBase

    Public Event AddUserButtonPressed()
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
