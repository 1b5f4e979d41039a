''' <summary>
''' Popup that prints the food instruments being issued and takes the signature for them. The
''' caller saves through SaveButtonPressed, defers the signature with SaveLaterButtonClicked, and
''' retries a failed EBT issuance with RetryEBTClicked.
''' </summary>
Public Class PrintandSign
    Inherits ViewModelBase

    Public Event SaveButtonPressed()
    Public Event SaveLaterButtonClicked()
    Public Event RetryEBTClicked()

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
