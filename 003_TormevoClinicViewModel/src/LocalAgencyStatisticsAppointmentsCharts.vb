''' <summary>
''' Popup of the local agency statistics screen with the appointments charts of the agency's clinics.
''' </summary>
Public Class LocalAgencyStatisticsAppointmentsCharts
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
