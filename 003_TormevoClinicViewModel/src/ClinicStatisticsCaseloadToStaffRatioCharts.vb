''' <summary>
''' Popup of the clinic statistics screen with the caseload to staff ratio charts of the selected clinics.
''' </summary>
Public Class ClinicStatisticsCaseloadToStaffRatioCharts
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

    ''' <summary>
    ''' The caseload to staff ratio of one role.
    ''' </summary>
    Public Class CaseloadToStaffByRole
        Public Property RoleName As String
        Public Property CaseloadToStaff As Decimal
    End Class
End Class
