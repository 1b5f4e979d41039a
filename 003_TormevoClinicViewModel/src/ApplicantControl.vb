''' <summary>
''' Popup that adds participants to a family and searches for duplicates of them first.
''' </summary>
Public Class ApplicantControl
    Inherits ViewModelBase

    Public Event OKCommand()
    Public Event OnDuplicateParticipantResultsShowOrHide(ByVal Show As Boolean)
    Public Event DuplicateParticipantsFoundAndDecidedToNavigateAway()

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
