''' <summary>
''' Popup of the local agency statistics screen with the appointments charts of the agency's clinics.
''' </summary>
Public Class LocalAgencyStatisticsAppointmentsCharts
    Inherits StatisticsChartsPopup

    Private ReadOnly m_LocalAgencyID As Integer

    ''' <summary>
    ''' The charts of the local agency over the selected clinics, each clinic labelled by its alternate ID
    ''' and name.
    ''' </summary>
    Public Sub New(ByVal LocalAgencyID As Integer, ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New(ClinicIDs, ClinicAlternateIDs, ClinicNames)
        m_LocalAgencyID = LocalAgencyID
    End Sub

    Public ReadOnly Property LocalAgencyID As Integer
        Get
            Return m_LocalAgencyID
        End Get
    End Property

    Protected Overrides Sub LoadStatistics()
        LoadAppointmentsChart()
    End Sub
End Class
