''' <summary>
''' Popup that confirms voiding the selected food instruments and shows the EBT responses of the
''' void.
''' </summary>
Public Class ConfirmVoidFI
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
