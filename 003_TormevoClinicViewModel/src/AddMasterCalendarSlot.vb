''' <summary>
''' Popup that adds a slot to a clinic's master calendar on a given day.
''' </summary>
Public Class AddMasterCalendarSlot
    Inherits ViewModelBase

    Public Event AddMasterCalendarSlotSaved()
    Public Event AddMasterCalendarSlotCancelled()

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
