''' <summary>
''' Popup of the clinic statistics screen with the space charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsSpaceCharts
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
