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

    Protected Overrides Sub LoadStatistics()
        StartChart("Caseload To Staff Ratio By Clinic", "Clinics", "Caseload/Staff")
        For Each ratio In Model.Clinic.GetCaseloadToTotalStaffRatioByReportingPeriodClinics(CurrentMonthToDate, ReportingFiscalYear, ReportingMonth, ShowForAllMonths, ClinicIDs)
            AddClinicPoint(ratio.Item1, Convert.ToDouble(ratio.Item2.GetValueOrDefault()), "Caseload/Staff")
        Next
        ' The clinic's own ratio in each role held at it.
        Dim roleNames As Dictionary(Of Integer, String) = Model.AppRole.GetAllAppRoles().ToDictionary(Function(_R) _R.ID, Function(_R) _R.Name)
        Dim byRole = Model.Clinic.GetCaseloadToStaffRatioByReportingPeriodRoleClinics(CurrentMonthToDate, ReportingFiscalYear, ReportingMonth, ShowForAllMonths, New List(Of Integer) From {m_ClinicID}).FirstOrDefault()
        CaseloadToStaffRatioByRole = New ObservableCollection(Of CaseloadToStaffByRole)(
            If(byRole Is Nothing, New List(Of Tuple(Of Integer, Decimal?)), byRole.Item2).Select(Function(_R) New CaseloadToStaffByRole With {
                .RoleName = If(roleNames.ContainsKey(_R.Item1), roleNames(_R.Item1), _R.Item1.ToString()), .CaseloadToStaff = _R.Item2.GetValueOrDefault()}))
    End Sub

    Private m_CaseloadToStaffRatioByRole As New ObservableCollection(Of CaseloadToStaffByRole)
    ''' <summary>The clinic's caseload to staff ratio in each role held at it.</summary>
    Public Property CaseloadToStaffRatioByRole As ObservableCollection(Of CaseloadToStaffByRole)
        Get
            Return m_CaseloadToStaffRatioByRole
        End Get
        Set(value As ObservableCollection(Of CaseloadToStaffByRole))
            m_CaseloadToStaffRatioByRole = value
            RaisePropertyChanged("CaseloadToStaffRatioByRole")
        End Set
    End Property
End Class
