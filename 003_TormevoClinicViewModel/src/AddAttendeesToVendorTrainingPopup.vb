''' <summary>
''' Popup that adds vendor representatives as attendees of a vendor training event.
''' </summary>
Public Class AddAttendeesToVendorTrainingPopup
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
