''' <summary>
''' What the statistics screens' chart popups share: the selected clinics, each labelled by its alternate ID and
''' name, the reporting period chosen (as LocalAgencyStatisticsFoodCharts chooses it), the Demo chart each fills
''' from the model (LoadStatistics) when the popup opens or the period changes, and whether the popup shows.
''' </summary>
Public MustInherit Class StatisticsChartsPopup
    Inherits ViewModelBase

    Private ReadOnly m_ClinicIDs As List(Of Integer)
    Private ReadOnly m_ClinicAlternateIDs As Dictionary(Of Integer, String)
    Private ReadOnly m_ClinicNames As Dictionary(Of Integer, String)
    Private m_ShowPopup As Boolean
    Private m_Demo As New Demo
    Private m_CurrentMonthToDate As Boolean
    Private m_FiscalYears As ObservableCollection(Of FiscalYearHelperClass)
    Private m_SelectedFiscalYear As FiscalYearHelperClass
    Private m_SelectedReportingPeriod As KeyValuePair(Of Integer, String)?
    Private m_SelectedReportingMonth As KeyValuePair(Of Integer, String)?
    Private m_ShowForAllMonths As Boolean

    Protected Sub New(ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New()
        m_ClinicIDs = If(ClinicIDs, New List(Of Integer))
        m_ClinicAlternateIDs = If(ClinicAlternateIDs, New Dictionary(Of Integer, String))
        m_ClinicNames = If(ClinicNames, New Dictionary(Of Integer, String))
        m_SelectedReportingPeriod = New KeyValuePair(Of Integer, String)(1, ReportingPeriodTypes(1))
        m_CurrentMonthToDate = True
    End Sub

    ''' <summary>Fills the chart (Demo) and the popup's figures from the model for the reporting period chosen.</summary>
    Protected MustOverride Sub LoadStatistics()

    ''' <summary>The chart of the popup; LoadStatistics fills its series.</summary>
    Public Property Demo As Demo
        Get
            Return m_Demo
        End Get
        Set(value As Demo)
            m_Demo = value
            RaisePropertyChanged("Demo")
        End Set
    End Property

    Public ReadOnly Property ReportingPeriodTypes As Dictionary(Of Integer, String)
        Get
            Return ClinicStatistics.ReportingPeriodTypes
        End Get
    End Property

    Public ReadOnly Property ReportingMonths As Dictionary(Of Integer, String)
        Get
            Return ClinicStatistics.ReportingMonths
        End Get
    End Property

    Public Property FiscalYears As ObservableCollection(Of FiscalYearHelperClass)
        Get
            Return m_FiscalYears
        End Get
        Set(value As ObservableCollection(Of FiscalYearHelperClass))
            m_FiscalYears = value
            RaisePropertyChanged("FiscalYears")
        End Set
    End Property

    ''' <summary>Choosing a year clears the month; the charts load again once a month is chosen.</summary>
    Public Property SelectedFiscalYear As FiscalYearHelperClass
        Get
            Return m_SelectedFiscalYear
        End Get
        Set(value As FiscalYearHelperClass)
            m_SelectedFiscalYear = value
            SelectedReportingMonth = Nothing
            RaisePropertyChanged("SelectedFiscalYear")
        End Set
    End Property

    ''' <summary>1 the current month to date (loads at once), 2 a state or 3 a federal fiscal year (its years to choose from).</summary>
    Public Property SelectedReportingPeriod As KeyValuePair(Of Integer, String)?
        Get
            Return m_SelectedReportingPeriod
        End Get
        Set(value As KeyValuePair(Of Integer, String)?)
            m_SelectedReportingPeriod = value
            If value.HasValue Then
                Select Case value.Value.Key
                    Case 1
                        CurrentMonthToDate = True
                        m_SelectedFiscalYear = Nothing
                        m_SelectedReportingMonth = Nothing
                        RaisePropertyChanged("SelectedFiscalYear", "SelectedReportingMonth")
                        Refresh()
                    Case 2
                        If ClinicStatistics.StateFiscalYears IsNot Nothing Then FiscalYears = New ObservableCollection(Of FiscalYearHelperClass)(ClinicStatistics.StateFiscalYears)
                        SelectedReportingMonth = Nothing
                        CurrentMonthToDate = False
                    Case 3
                        If ClinicStatistics.FederalFiscalYears IsNot Nothing Then FiscalYears = New ObservableCollection(Of FiscalYearHelperClass)(ClinicStatistics.FederalFiscalYears)
                        SelectedReportingMonth = Nothing
                        CurrentMonthToDate = False
                End Select
            End If
            RaisePropertyChanged("SelectedReportingPeriod")
        End Set
    End Property

    ''' <summary>A month of the fiscal year, or 13 all of its months; with a year chosen the charts load again.</summary>
    Public Property SelectedReportingMonth As KeyValuePair(Of Integer, String)?
        Get
            Return m_SelectedReportingMonth
        End Get
        Set(value As KeyValuePair(Of Integer, String)?)
            m_SelectedReportingMonth = value
            If value.HasValue Then
                ShowForAllMonths = value.Value.Key = 13
                If SelectedFiscalYear IsNot Nothing Then Refresh()
            End If
            RaisePropertyChanged("SelectedReportingMonth")
        End Set
    End Property

    Public Property CurrentMonthToDate As Boolean
        Get
            Return m_CurrentMonthToDate
        End Get
        Set(value As Boolean)
            m_CurrentMonthToDate = value
            RaisePropertyChanged("CurrentMonthToDate")
        End Set
    End Property

    Public Property ShowForAllMonths As Boolean
        Get
            Return m_ShowForAllMonths
        End Get
        Set(value As Boolean)
            m_ShowForAllMonths = value
            RaisePropertyChanged("ShowForAllMonths")
        End Set
    End Property

    ''' <summary>The fiscal year chosen; Nothing for the current month to date.</summary>
    Protected ReadOnly Property ReportingFiscalYear As Model.FiscalYear
        Get
            Return If(SelectedFiscalYear IsNot Nothing AndAlso Not CurrentMonthToDate, SelectedFiscalYear.FiscalyearVM, Nothing)
        End Get
    End Property

    ''' <summary>The month key chosen (0 when none).</summary>
    Protected ReadOnly Property ReportingMonth As Integer
        Get
            Return If(SelectedReportingMonth.HasValue, SelectedReportingMonth.Value.Key, 0)
        End Get
    End Property

    ''' <summary>
    ''' The first and last day of the reporting period: the current month to date, else the fiscal year chosen
    ''' (all of it, or the calendar month of it chosen). False when no period is chosen.
    ''' </summary>
    Protected Function GetReportingPeriodDates(ByRef StartDate As Date, ByRef EndDate As Date) As Boolean
        If CurrentMonthToDate OrElse ReportingFiscalYear Is Nothing Then
            EndDate = Model.TormevoDate.Today
            StartDate = New Date(EndDate.Year, EndDate.Month, 1)
            Return CurrentMonthToDate
        End If
        Dim year As Model.FiscalYear = ReportingFiscalYear
        If ShowForAllMonths OrElse ReportingMonth < 1 OrElse ReportingMonth > 12 Then
            StartDate = year.StartDate
            EndDate = year.EndDate
        Else
            Dim monthStart As New Date(year.StartDate.Year, year.StartDate.Month, 1)
            While monthStart.Month <> ReportingMonth AndAlso monthStart <= year.EndDate
                monthStart = monthStart.AddMonths(1)
            End While
            StartDate = monthStart
            EndDate = monthStart.AddMonths(1).AddDays(-1)
        End If
        Return True
    End Function

    ''' <summary>Starts the chart over with that title and axis titles and a fresh first series.</summary>
    Protected Sub StartChart(ChartTitle As String, XTitle As String, YTitle As String)
        Demo.ChartTitle = ChartTitle
        Demo.XTitle = XTitle
        Demo.YTitle = YTitle
        Demo.Series1 = New ObservableCollection(Of SelectedChartsData)
    End Sub

    ''' <summary>Adds a clinic's value to the first series: labelled by the clinic's alternate ID, its name the tooltip.</summary>
    Protected Sub AddClinicPoint(ClinicID As Integer, Value As Double, DataPointToolTip As String)
        Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Value,
                                                     .IndependantValue = If(ClinicAlternateIDs.ContainsKey(ClinicID), ClinicAlternateIDs(ClinicID), ClinicID.ToString()),
                                                     .ToolTip = If(ClinicNames.ContainsKey(ClinicID), ClinicNames(ClinicID), Nothing),
                                                     .DataPointToolTip = DataPointToolTip})
        Demo.XMax = Math.Max(Demo.XMax, Value)
    End Sub

    ''' <summary>
    ''' The appointments chart: the appointments each clinic has scheduled in the period (first series) and those
    ''' cancelled or missed (second series), as the model counts them by purpose.
    ''' </summary>
    Protected Sub LoadAppointmentsChart()
        StartChart("Appointments By Clinic", "Clinics", "Appointments")
        Demo.Series2 = New ObservableCollection(Of SelectedChartsData)
        Demo.Series1Title = "Scheduled"
        Demo.Series2Title = "Cancelled / No Show"
        Dim startDate, endDate As Date
        If Not GetReportingPeriodDates(startDate, endDate) OrElse ClinicIDs.Count = 0 Then Return
        Dim counts = Model.LocalAgency.GetAppointmentsCountByCustomDateRange(startDate, endDate, ClinicIDs)
        For Each clinicID In ClinicIDs
            Dim id As Integer = clinicID
            Dim scheduled = counts.Where(Function(_C) _C.Item2 = id AndAlso _C.Item1 <> Model.LocalAgency.AppointmentPurposes.CancelNoShow).Sum(Function(_C) _C.Item3)
            Dim missed = counts.Where(Function(_C) _C.Item2 = id AndAlso _C.Item1 = Model.LocalAgency.AppointmentPurposes.CancelNoShow).Sum(Function(_C) _C.Item3)
            AddClinicPoint(id, scheduled, "Scheduled")
            Demo.Series2.Add(New SelectedChartsData With {.DependantValue = missed, .IndependantValue = Demo.Series1.Last().IndependantValue, .ToolTip = Demo.Series1.Last().ToolTip, .DataPointToolTip = "Cancelled / No Show"})
        Next
    End Sub

    ''' <summary>The certifications chart: the certifications each clinic made in the months of the period.</summary>
    Protected Sub LoadCertificationsChart()
        StartChart("Certifications By Clinic", "Clinics", "Certifications")
        Dim startDate, endDate As Date
        If Not GetReportingPeriodDates(startDate, endDate) OrElse ClinicIDs.Count = 0 Then Return
        Dim reports As New List(Of Model.CertificationReport)
        Dim month As New Date(startDate.Year, startDate.Month, 1)
        While month <= endDate
            reports.AddRange(Model.CertificationReport.GetCertificationReportsByClinicIDList(month.Month, month.Year, ClinicIDs))
            month = month.AddMonths(1)
        End While
        For Each clinicID In ClinicIDs
            Dim id As Integer = clinicID
            AddClinicPoint(id, reports.Where(Function(_R) _R.ClinicID = id).Sum(Function(_R) _R.TotalCertifications.GetValueOrDefault()), "Certifications")
        Next
    End Sub

    ''' <summary>Loads the statistics again and shows them.</summary>
    Protected Sub Refresh()
        Demo.XMax = 0
        LoadStatistics()
        RaisePropertyChanged("Demo")
    End Sub

    ''' <summary>Closes the popup; what was loaded stays for the next opening.</summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(param) ShowPopup = False)
        End Get
    End Property

    ''' <summary>The clinics the charts cover.</summary>
    Public ReadOnly Property ClinicIDs As List(Of Integer)
        Get
            Return m_ClinicIDs
        End Get
    End Property

    ''' <summary>The alternate ID of each clinic, by clinic ID.</summary>
    Public ReadOnly Property ClinicAlternateIDs As Dictionary(Of Integer, String)
        Get
            Return m_ClinicAlternateIDs
        End Get
    End Property

    ''' <summary>The name of each clinic, by clinic ID.</summary>
    Public ReadOnly Property ClinicNames As Dictionary(Of Integer, String)
        Get
            Return m_ClinicNames
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' Opening the popup loads the charts of the period chosen.
            If value Then Refresh()
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
