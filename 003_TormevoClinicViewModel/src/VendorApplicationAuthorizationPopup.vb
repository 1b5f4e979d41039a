''' <summary>
''' Popup that shows and completes a step of a vendor's application for authorization.
''' </summary>
Public Class VendorApplicationAuthorizationPopup
    Inherits ViewModelBase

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
