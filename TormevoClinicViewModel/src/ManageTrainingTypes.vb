''' <summary>
''' Popup that maintains the staff training types; OnPopupClosed tells the associating screen to
''' reload them.
''' </summary>
Public Class ManageTrainingTypes
    Inherits ViewModelBase

    Public Event OnPopupClosed()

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
