''' <summary>
''' Popup of the clinic statistics screen with the appointments charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsAppointmentsCharts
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
