''' <summary>
''' Popup of the clinic statistics screen with the certifications charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsCertificationsCharts
    Inherits StatisticsChartsPopup

    Private ReadOnly m_ClinicID As Integer

    ''' <summary>
    ''' The charts of the clinic over the selected clinics, each clinic labelled by its alternate ID
    ''' and name.
    ''' </summary>
    Public Sub New(ByVal ClinicID As Integer, ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New(ClinicIDs, ClinicAlternateIDs, ClinicNames)
        m_ClinicID = ClinicID
    End Sub

    Public ReadOnly Property ClinicID As Integer
        Get
            Return m_ClinicID
        End Get
    End Property

    Protected Overrides Sub LoadStatistics()
        LoadCertificationsChart()
    End Sub
End Class
