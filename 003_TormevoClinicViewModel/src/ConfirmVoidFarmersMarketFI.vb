''' <summary>
''' Popup that confirms voiding farmers market food instruments.
''' </summary>
Public Class ConfirmVoidFarmersMarketFI
    Inherits ViewModelBase

    Private m_ConfirmationMessage As String
    Public Property ConfirmationMessage As String
        Get
            Return m_ConfirmationMessage
        End Get
        Set(value As String)
            m_ConfirmationMessage = value
            RaisePropertyChanged("ConfirmationMessage")
        End Set
    End Property

    Private m_IsPopupResultValid As Boolean
    Public Property IsPopupResultValid As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
        End Set
    End Property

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
