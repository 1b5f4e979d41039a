''' <summary>
''' Popup that adds, edits or views one site of an outreach organization.
''' </summary>
Public Class AddEditViewOutreachOrganizationSitePopup
    Inherits ViewModelBase

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

    Private m_IsNew As Boolean
    Public Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
        Set(value As Boolean)
            m_IsNew = value
            RaisePropertyChanged("IsNew")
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
