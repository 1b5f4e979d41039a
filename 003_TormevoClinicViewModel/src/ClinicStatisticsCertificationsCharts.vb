''' <summary>
''' Popup of the clinic statistics screen with the certifications charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsCertificationsCharts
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
