''' <summary>
''' Popup that adds or edits a manufacturer on the manufacturer maintenance screen.
''' </summary>
Public Class AddOrEditManufacturerPopup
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
