' Holds the state behind a popup chart that compares caseload-to-staff ratios across the clinics
' of one local agency. It shows either a total per clinic against local and state agency values,
' or the ratios for one selected role. Choosing a reporting period, fiscal year and month drives
' two loads: LoadHighLevelStatistics fills the agency-level numbers directly, and
' LoadGraphStatistics is handed to StartAsynchronousTasks to fetch the per-clinic and per-role
' lists. ShowStatistics turns those lists into series, titles and a Y axis maximum on the shared
' Demo object, but only when a view flag, the popup flag or the selected role is set, so the chart
' reflects whatever lists were last stored. The clinic IDs, alternate IDs and names given to the
' constructor must describe the same clinics, since every plotted point looks up both dictionaries
' by clinic ID.
Imports System.Windows.Input
Imports Tormevo.Framework
Imports System.Collections.ObjectModel

Public Class LocalAgencyStatisticsCaseloadToStaffCharts

    Inherits ViewModelBase

#Region "Variables"

    Dim m_Demo As Demo
    Dim m_ShowPopup As Boolean
    Dim m_ShowTotalCaseloadToStaffRatio As Boolean
    Dim m_ShowCaseloadToStaffRatioByRole As Boolean
    Dim m_LocalAgencyID As Integer
    Dim m_LocalAgencyCaseloadToStaff As Nullable(Of Decimal)
    Dim m_StateAgencyCaseloadToStaff As Nullable(Of Decimal)
    Dim m_SelectedAppRoleVM As AppRoleVM
    Dim m_AppRolesVM As ObservableCollection(Of AppRoleVM)
    Dim m_CurrentMonthToDate As Boolean
    Dim m_FiscalYears As ObservableCollection(Of FiscalYearHelperClass)
    Dim m_SelectedFiscalYear As FiscalYearHelperClass
    Dim m_SelectedReportingPeriod As Nullable(Of KeyValuePair(Of Integer, String))
    Dim m_SelectedReportingMonth As Nullable(Of KeyValuePair(Of Integer, String))
    Dim m_ShowForAllMonths As Boolean
    Dim m_ClinicAlternateIDs As Dictionary(Of Integer, String)
    Dim m_ClinicNames As Dictionary(Of Integer, String)
    ''' <summary>
    ''' The order of these IDs sets the order of points on the X axis in both charts. Every ID must
    ''' be a key in m_ClinicAlternateIDs and m_ClinicNames, or building a series throws
    ''' KeyNotFoundException. The list must not be Nothing, since both loads read its Count.
    ''' </summary>
    Dim m_ClinicIDs As List(Of Integer)
#End Region

#Region "Properties"

    ''' <summary>
    ''' Pairs each clinic ID with its total caseload-to-staff ratio and is filled by
    ''' LoadGraphStatistics. It starts as an empty list. As an auto-property it raises no change
    ''' notification, so new data reaches the chart only through ShowStatistics.
    ''' </summary>
    Public Property CaseloadToStaffRatioByClinic As New List(Of Tuple(Of Integer, Nullable(Of Decimal)))

    ''' <summary>
    ''' Item1 is the caseload across all clinics, Item2 the state agency ratio, Item3 the local
    ''' agency ratio, and Item4 a list of role-name and ratio pairs, as read by
    ''' LoadHighLevelStatistics and the total chart. It stays Nothing until the first high-level
    ''' load.
    ''' </summary>
    Public Property AverageCaseloadToStaffRatio As Tuple(Of Nullable(Of Integer), Nullable(Of Decimal), Nullable(Of Decimal), List(Of Tuple(Of String, Nullable(Of Decimal))))

    ''' <summary>
    ''' The outer Item1 is a role ID matched against SelectedAppRoleVM.ID, and its inner list pairs
    ''' each clinic ID with that role's ratio. It stays Nothing until LoadGraphStatistics assigns
    ''' it.
    ''' </summary>
    Public Property CaseloadToStaffRatioByClinicRole As List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Nullable(Of Decimal)))))

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' Opening the popup always selects the total view, which rebuilds the total chart.
            ' Closing it leaves the view flags as they were.
            If value Then
                ShowTotalCaseloadToStaffRatio = True
            End If
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property Demo() As Demo
        Get
            Return Me.m_Demo
        End Get
        Set(ByVal value As Demo)
            Me.m_Demo = value
            Me.RaisePropertyChanged("Demo")
        End Set
    End Property

    Public Property ShowTotalCaseloadToStaffRatio As Boolean
        Get
            Return m_ShowTotalCaseloadToStaffRatio
        End Get
        Set(value As Boolean)
            m_ShowTotalCaseloadToStaffRatio = value

            ' Turning the total view on shows the multi-clinic layout first; ShowStatistics then
            ' switches to the single-clinic layout when there is at most one clinic. Setting the
            ' flag to False changes nothing else.
            If m_ShowTotalCaseloadToStaffRatio Then
                ShowTotalCaseloadToStaffRatioMultiClinics = True
                ShowStatistics("TotalCaseloadToStaffRatio")
            End If
            RaisePropertyChanged("ShowTotalCaseloadToStaffRatio")
        End Set
    End Property

    Public Property ShowCaseloadToStaffRatioByRole As Boolean
        Get
            Return m_ShowCaseloadToStaffRatioByRole
        End Get
        Set(value As Boolean)
            m_ShowCaseloadToStaffRatioByRole = value
            ' The by-role chart hides both total layouts, and setting this flag back to False does
            ' not restore them.
            If m_ShowCaseloadToStaffRatioByRole Then
                ShowTotalCaseloadToStaffRatioMultiClinics = False
                ShowTotalCaseloadToStaffRatioSingleClinic = False
                ShowStatistics("CaseloadToStaffRatioByRole")
            End If
            RaisePropertyChanged("ShowCaseloadToStaffRatioByRole")
        End Set
    End Property

    Dim m_ShowTotalCaseloadToStaffRatioMultiClinics As Boolean
    Public Property ShowTotalCaseloadToStaffRatioMultiClinics As Boolean
        Get
            Return m_ShowTotalCaseloadToStaffRatioMultiClinics
        End Get
        Set(value As Boolean)
            m_ShowTotalCaseloadToStaffRatioMultiClinics = value
            ' The multi- and single-clinic flags clear each other only when set True, so the chain
            ' stops after one step: setting this True sets the other to False, and that setter
            ' then does nothing more.
            If value Then
                ShowTotalCaseloadToStaffRatioSingleClinic = False
            End If
            RaisePropertyChanged("ShowTotalCaseloadToStaffRatioMultiClinics")
        End Set
    End Property

    Dim m_ShowTotalCaseloadToStaffRatioSingleClinic As Boolean
    Public Property ShowTotalCaseloadToStaffRatioSingleClinic As Boolean
        Get
            Return m_ShowTotalCaseloadToStaffRatioSingleClinic
        End Get
        Set(value As Boolean)
            m_ShowTotalCaseloadToStaffRatioSingleClinic = value
            If value Then
                ShowTotalCaseloadToStaffRatioMultiClinics = False
            End If
            RaisePropertyChanged("ShowTotalCaseloadToStaffRatioSingleClinic")
        End Set
    End Property

    Public Property LocalAgencyCaseloadToStaff As Nullable(Of Decimal)
        Get

            ' Reading rounds the stored value to two places using Math.Round's default
            ' round-to-even rule and writes it back, so 12.345 reads as 12.34 and 12.346 as 12.35.
            ' This rounding raises no change notification.
            If m_LocalAgencyCaseloadToStaff.HasValue Then
                m_LocalAgencyCaseloadToStaff = Math.Round(m_LocalAgencyCaseloadToStaff.Value, 2)
            End If
            Return m_LocalAgencyCaseloadToStaff
        End Get
        Set
            m_LocalAgencyCaseloadToStaff = Value
            RaisePropertyChanged("LocalAgencyCaseloadToStaff")
        End Set
    End Property

    Public Property StateAgencyCaseloadToStaff As Nullable(Of Decimal)
        Get

            ' Applies the same read-time rounding as LocalAgencyCaseloadToStaff.
            If m_StateAgencyCaseloadToStaff.HasValue Then
                m_StateAgencyCaseloadToStaff = Math.Round(m_StateAgencyCaseloadToStaff.Value, 2)
            End If
            Return m_StateAgencyCaseloadToStaff
        End Get
        Set
            m_StateAgencyCaseloadToStaff = Value
            RaisePropertyChanged("StateAgencyCaseloadToStaff")
        End Set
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

    Public Property SelectedFiscalYear As FiscalYearHelperClass
        Get
            Return m_SelectedFiscalYear
        End Get
        Set(value As FiscalYearHelperClass)
            m_SelectedFiscalYear = value
            ' Changing the fiscal year clears the month without loading; statistics reload only
            ' once a month is picked for that year.
            SelectedReportingMonth = Nothing
            RaisePropertyChanged("SelectedFiscalYear")
        End Set
    End Property

    Public ReadOnly Property ReportingPeriodTypes() As Dictionary(Of Integer, String)
        Get
            Return ClinicStatistics.ReportingPeriodTypes
        End Get
    End Property

    Public ReadOnly Property ReportingMonths() As Dictionary(Of Integer, String)
        Get
            Return ClinicStatistics.ReportingMonths
        End Get
    End Property

    Public Property SelectedReportingPeriod As Nullable(Of KeyValuePair(Of Integer, String))
        Get
            Return m_SelectedReportingPeriod
        End Get
        Set(value As Nullable(Of KeyValuePair(Of Integer, String)))
            m_SelectedReportingPeriod = value
            ' Key 1 means current month to date: the fiscal year and month are cleared and both
            ' loads start at once with month 0. Clearing SelectedFiscalYear already clears the
            ' month through its setter. Any other key, or Nothing, only stores the value.
            If m_SelectedReportingPeriod.HasValue AndAlso m_SelectedReportingPeriod.Value.Key = 1 Then
                CurrentMonthToDate = True
                SelectedFiscalYear = Nothing
                SelectedReportingMonth = Nothing
                LoadHighLevelStatistics()
                ' The high-level load runs first on the calling thread, and the graph load is
                ' passed to StartAsynchronousTasks; the chart is not rebuilt when it finishes.
                StartAsynchronousTasks(New Action() {New Action(AddressOf Me.LoadGraphStatistics)})
            ElseIf m_SelectedReportingPeriod.HasValue AndAlso m_SelectedReportingPeriod.Value.Key = 2 Then
                ' Keys 2 and 3 only swap the fiscal year list and clear the month, and nothing
                ' loads until a month is chosen. If ClinicStatistics returns Nothing for the list,
                ' the previous FiscalYears stay. SelectedFiscalYear is not cleared here.
                If ClinicStatistics.FederalFiscalYears IsNot Nothing Then
                    FiscalYears = New ObservableCollection(Of FiscalYearHelperClass)(ClinicStatistics.FederalFiscalYears)
                End If
                SelectedReportingMonth = Nothing
                CurrentMonthToDate = False
            ElseIf m_SelectedReportingPeriod.HasValue AndAlso m_SelectedReportingPeriod.Value.Key = 3 Then
                If ClinicStatistics.StateFiscalYears IsNot Nothing Then
                    FiscalYears = New ObservableCollection(Of FiscalYearHelperClass)(ClinicStatistics.StateFiscalYears)
                End If
                SelectedReportingMonth = Nothing
                CurrentMonthToDate = False
            End If
            RaisePropertyChanged("SelectedReportingPeriod")
        End Set
    End Property

    Public Property SelectedReportingMonth As Nullable(Of KeyValuePair(Of Integer, String))
        Get
            Return m_SelectedReportingMonth
        End Get
        Set(value As Nullable(Of KeyValuePair(Of Integer, String)))
            m_SelectedReportingMonth = value
            ' Key 13 selects all months of the fiscal year. Setting the month to Nothing stores it
            ' without starting a load, which the fiscal year and period setters rely on when they
            ' clear it.
            If m_SelectedReportingMonth.HasValue Then
                If m_SelectedReportingMonth.Value.Key = 13 Then
                    ShowForAllMonths = True
                Else
                    ShowForAllMonths = False
                End If
                ' Both loads need a fiscal year here; without one, the month is stored and nothing
                ' loads.
                If SelectedFiscalYear IsNot Nothing Then
                    LoadHighLevelStatistics()
                    StartAsynchronousTasks(New Action() {New Action(AddressOf Me.LoadGraphStatistics)})
                End If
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

    Dim m_AllClinicsCaseLoad As Nullable(Of Integer)
    Public Property AllClinicsCaseLoad As Nullable(Of Integer)
        Get
            Return m_AllClinicsCaseLoad
        End Get
        Set(value As Nullable(Of Integer))
            m_AllClinicsCaseLoad = value
            RaisePropertyChanged("AllClinicsCaseLoad")
        End Set
    End Property

#End Region

#Region "ViewAdded"

    Public Property SelectedAppRoleVM As AppRoleVM
        Get
            Return m_SelectedAppRoleVM
        End Get
        Set(value As AppRoleVM)
            m_SelectedAppRoleVM = value
            ' Any non-null role rebuilds the by-role chart on Demo, even while the total view is
            ' showing. Nothing leaves the chart unchanged.
            If value IsNot Nothing Then
                ShowStatistics("CaseloadToStaffRatioByRole")
            End If
            RaisePropertyChanged("SelectedAppRoleVM")
        End Set
    End Property

    Public ReadOnly Property AppRolesVM As ObservableCollection(Of AppRoleVM)
        Get
            Return m_AppRolesVM
        End Get
    End Property

    Public Property LocalAgencyCaseloadToStaffRatioByRole As ObservableCollection(Of ClinicStatisticsCaseloadToStaffRatioCharts.CaseloadToStaffByRole)
        Get
            Return m_LocalAgencyCaseloadToStaffRatioByRole
        End Get
        Set(value As ObservableCollection(Of ClinicStatisticsCaseloadToStaffRatioCharts.CaseloadToStaffByRole))
            m_LocalAgencyCaseloadToStaffRatioByRole = value
            ' Also notifies IsCaseloadToStaffRatioByRoleVisible, whose value depends only on this
            ' collection.
            RaisePropertyChanged("LocalAgencyCaseloadToStaffRatioByRole", "IsCaseloadToStaffRatioByRoleVisible")
        End Set
    End Property

    Public ReadOnly Property IsCaseloadToStaffRatioByRoleVisible As Boolean
        Get
            Return If(m_LocalAgencyCaseloadToStaffRatioByRole IsNot Nothing AndAlso m_LocalAgencyCaseloadToStaffRatioByRole.Count > 0, True, False)
        End Get
    End Property

    Dim m_LocalAgencyCaseloadToStaffRatioByRole As ObservableCollection(Of ClinicStatisticsCaseloadToStaffRatioCharts.CaseloadToStaffByRole)
#End Region

#Region "Constructors"
    Public Sub New(ByVal LocalAgencyID As Integer, ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New()
        m_ClinicIDs = ClinicIDs
        m_LocalAgencyID = LocalAgencyID
        m_ClinicAlternateIDs = ClinicAlternateIDs
        m_ClinicNames = ClinicNames
        ' Every app role becomes a selectable AppRoleVM; the list is built once here and never
        ' refreshed.
        Dim AppRoles = Tormevo.Model.AppRole.GetAllAppRoles()
        m_AppRolesVM = New ObservableCollection(Of AppRoleVM)(AppRoles.[Select](Function(x) New AppRoleVM(x)))
        ' Selecting key 1 here runs the period setter, so the current-month-to-date statistics
        ' load before Demo is created. ReportingPeriodTypes must contain key 1, or the indexer
        ' throws. LoadHighLevelStatistics does not touch Demo, so this order works.
        SelectedReportingPeriod = New KeyValuePair(Of Integer, String)(1, ReportingPeriodTypes(1))
        Me.Demo = New Demo
    End Sub
#End Region


    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Each read returns a new RelayCommand whose only action closes the popup.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#Region "Methods"
    Private Sub LoadGraphStatistics()
        ' With no clinics, both lists keep their previous values.
        If m_ClinicIDs.Count > 0 Then
            ' The selections are read once here, since they can change on the UI thread while
            ' this load runs. Each list is built locally and then assigned in one step.
            Dim currentMonthToDateValue As Boolean = CurrentMonthToDate
            Dim fiscalYear As FiscalYearHelperClass = SelectedFiscalYear
            Dim reportingMonth As Nullable(Of KeyValuePair(Of Integer, String)) = SelectedReportingMonth
            Dim showForAllMonthsValue As Boolean = ShowForAllMonths
            Dim byClinic As List(Of Tuple(Of Integer, Nullable(Of Decimal)))
            ' When there is no fiscal year, Nothing is passed, and when there is no month, 0 is
            ' passed; this matches the current-month-to-date case.
            byClinic = Model.Clinic.GetCaseloadToTotalStaffRatioByReportingPeriodClinics(currentMonthToDateValue, If(fiscalYear IsNot Nothing, fiscalYear.FiscalyearVM, Nothing), If(reportingMonth.HasValue, reportingMonth.Value.Key, 0), showForAllMonthsValue, m_ClinicIDs)
            Dim byRole As List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Nullable(Of Decimal))))) = Model.Clinic.GetCaseloadToStaffRatioByReportingPeriodRoleClinics(currentMonthToDateValue, If(fiscalYear IsNot Nothing, fiscalYear.FiscalyearVM, Nothing), If(reportingMonth.HasValue, reportingMonth.Value.Key, 0), showForAllMonthsValue, m_ClinicIDs)
            CaseloadToStaffRatioByClinic = byClinic
            CaseloadToStaffRatioByClinicRole = byRole
        End If
    End Sub

    Private Sub LoadHighLevelStatistics()

        ' With no clinics, the agency values keep whatever was last loaded.
        If m_ClinicIDs.Count > 0 Then
            AverageCaseloadToStaffRatio = Model.LocalAgency.GetLocalAgenyCaseloadToStaffRatioByReportingPeriod(CurrentMonthToDate, If(SelectedFiscalYear IsNot Nothing, SelectedFiscalYear.FiscalyearVM, Nothing), If(SelectedReportingMonth.HasValue, SelectedReportingMonth.Value.Key, 0), ShowForAllMonths, m_LocalAgencyID)

            ' Missing agency ratios are shown as 0 rather than left empty, while
            ' AllClinicsCaseLoad stays Nothing when Item1 has no value.
            LocalAgencyCaseloadToStaff = If(AverageCaseloadToStaffRatio.Item3.HasValue, AverageCaseloadToStaffRatio.Item3, 0)
            StateAgencyCaseloadToStaff = If(AverageCaseloadToStaffRatio.Item2.HasValue, AverageCaseloadToStaffRatio.Item2, 0)
            AllClinicsCaseLoad = AverageCaseloadToStaffRatio.Item1

            ' A fresh collection replaces the old one on each load. Role ratios that are missing,
            ' zero or negative become 0, and the others are rounded to two places, so 7.456
            ' becomes 7.46.
            LocalAgencyCaseloadToStaffRatioByRole = New ObservableCollection(Of ClinicStatisticsCaseloadToStaffRatioCharts.CaseloadToStaffByRole)
            For Each item In AverageCaseloadToStaffRatio.Item4
                LocalAgencyCaseloadToStaffRatioByRole.Add(New ClinicStatisticsCaseloadToStaffRatioCharts.CaseloadToStaffByRole() With {.RoleName = item.Item1, .CaseloadToStaff = If(item.Item2 IsNot Nothing AndAlso item.Item2 > 0, Math.Round(CDec(item.Item2), 2), 0)})
            Next

        End If

    End Sub

    Private Sub OnCancel(ByVal e As Object)
        ShowPopup = False
    End Sub

    Private Sub ShowStatistics(ByVal param As String)

        ' Any other param value does nothing.
        Select Case param
            ' This case replaces the titles and Series1, hides Series6 and Series7 and sets
            ' YMax from Series1.
            Case "CaseloadToStaffRatioByRole"
                ' Series1Title and Series2 to Series5 keep whatever the total view last set; only
                ' the shown flags for Series6 and Series7 change here.
                Me.Demo.ChartTitle = "Caseload to Staff Ratio By Role"
                Me.Demo.ShowSeries6 = False
                Me.Demo.ShowSeries7 = False

                Me.Demo.YTitle = "Caseload/Staff"

                Me.Demo.XTitle = "Clinics"

                Me.Demo.Series1 = New ObservableCollection(Of SelectedChartsData)
                ' Only the first role entry whose ID equals the selected role's ID is used.
                ' Without a selected role, or before the lists load, Series1 stays empty and YMax
                ' keeps its previous value.
                If CaseloadToStaffRatioByClinicRole IsNot Nothing AndAlso CaseloadToStaffRatioByClinicRole.Count > 0 AndAlso m_SelectedAppRoleVM IsNot Nothing Then
                    Dim lstCaseloadToStaffRatioByClinicRole As List(Of Tuple(Of Integer, Nullable(Of Decimal))) = CaseloadToStaffRatioByClinicRole.Where(Function(x) x.Item1 = m_SelectedAppRoleVM.ID).Select(Function(x) x.Item2).FirstOrDefault
                    If lstCaseloadToStaffRatioByClinicRole IsNot Nothing AndAlso lstCaseloadToStaffRatioByClinicRole.Count > 0 Then
                        For Each item In m_ClinicIDs
                            Dim id As Integer = item
                            ' Each clinic gets one point, in m_ClinicIDs order. A clinic missing
                            ' from the role's list, or with no ratio, is plotted as 0, and only
                            ' the first entry per clinic counts.
                            Dim CaseloadToStaffRatio = lstCaseloadToStaffRatioByClinicRole.Where(Function(x) x.Item1 = id).Select(Function(_Item) _Item.Item2).FirstOrDefault
                            Dim value As Nullable(Of Decimal) = If(CaseloadToStaffRatio IsNot Nothing, CaseloadToStaffRatio, 0)
                            Me.Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(value.Value), .IndependantValue = m_ClinicAlternateIDs(id), .ToolTip = m_ClinicNames(id), .DataPointToolTip = "Caseload/Staff"})
                        Next
                    End If
                End If

                If Me.Demo.Series1.Count > 0 Then
                    ' The top of the axis is 10% above the highest role ratio, so a maximum of 8
                    ' gives 8.8.
                    Dim roleMaximum As Double = Me.Demo.Series1.Select(Function(_x) _x.DependantValue).Max()
                    Me.Demo.YMax = roleMaximum + 10 * roleMaximum / 100
                End If

            Case "TotalCaseloadToStaffRatio"

                Me.Demo.ChartTitle = "Caseload To Staff Ratio"
                ' The total view hides Series2 to Series5 and shows the two agency reference
                ' series, then clears the unused series and titles below.
                Me.Demo.ShowSeries2 = False
                Me.Demo.ShowSeries3 = False
                Me.Demo.ShowSeries4 = False
                Me.Demo.ShowSeries5 = False
                Me.Demo.ShowSeries6 = True
                Me.Demo.ShowSeries7 = True
                Me.Demo.Series1Title = "Clinic Caseload/Staff"
                Me.Demo.Series2Title = Nothing
                Me.Demo.Series3Title = Nothing
                Me.Demo.Series4Title = Nothing
                Me.Demo.Series5Title = Nothing
                Me.Demo.Series6Title = "Local Agency Caseload/Staff"
                Me.Demo.Series7Title = "State Agency Caseload/Staff"
                Me.Demo.YTitle = "Caseload/Staff"
                Me.Demo.XTitle = "Clinics"

                Me.Demo.Series1 = New ObservableCollection(Of SelectedChartsData)
                Me.Demo.Series2 = Nothing
                Me.Demo.Series3 = Nothing
                Me.Demo.Series4 = Nothing
                Me.Demo.Series5 = Nothing
                Me.Demo.Series6 = New ObservableCollection(Of SelectedChartsData)
                Me.Demo.Series7 = New ObservableCollection(Of SelectedChartsData)
                Me.Demo.Series8 = Nothing
                ' Clinics are plotted in m_ClinicIDs order, and a clinic missing from the loaded
                ' list, or with no ratio, gets 0.
                If CaseloadToStaffRatioByClinic IsNot Nothing AndAlso CaseloadToStaffRatioByClinic.Count > 0 Then
                    For Each item In m_ClinicIDs
                        Dim id As Integer = item
                        Dim CaseloadToStaffRatio = CaseloadToStaffRatioByClinic.Where(Function(x) x.Item1 = id).Select(Function(_Item) _Item.Item2).FirstOrDefault
                        Dim value As Nullable(Of Decimal) = If(CaseloadToStaffRatio IsNot Nothing, CaseloadToStaffRatio, 0)
                        Me.Demo.Series1.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(value.Value), .IndependantValue = m_ClinicAlternateIDs(id), .ToolTip = m_ClinicNames(id), .DataPointToolTip = "Clinic Caseload/Staff"})
                    Next
                End If

                ' This loop runs only after a high-level load; before that, Series6 and Series7
                ' stay empty.
                If AverageCaseloadToStaffRatio IsNot Nothing Then
                    For Each item In m_ClinicIDs
                        'series 6: the local agency value, repeated for every clinic
                        Dim id As Integer = item

                        Dim value As Nullable(Of Decimal) = If(AverageCaseloadToStaffRatio.Item3.HasValue, AverageCaseloadToStaffRatio.Item3, 0)

                        ' Alternate IDs label the X axis and clinic names become tooltips, the
                        ' same as for Series1.
                        Me.Demo.Series6.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(value.Value), .IndependantValue = m_ClinicAlternateIDs(id), .ToolTip = m_ClinicNames(id), .DataPointToolTip = "Local Agency Caseload/Staff"})

                        'series 7
                        value = If(AverageCaseloadToStaffRatio.Item2.HasValue, AverageCaseloadToStaffRatio.Item2, 0)

                        Me.Demo.Series7.Add(New SelectedChartsData With {.DependantValue = Convert.ToDouble(value.Value), .IndependantValue = m_ClinicAlternateIDs(id), .ToolTip = m_ClinicNames(id), .DataPointToolTip = "State Agency Caseload/Staff"})

                    Next
                End If

                ' Collecting maxima only from non-empty series keeps Max from throwing on an empty
                ' sequence.
                Dim listOfSeriesMaximum As New List(Of Double)

                If Me.Demo.Series1.Count > 0 Then
                    listOfSeriesMaximum.Add(Me.Demo.Series1.Select(Function(_x) _x.DependantValue).Max())
                End If

                If Me.Demo.Series6.Count > 0 Then
                    listOfSeriesMaximum.Add(Me.Demo.Series6.Select(Function(_x) _x.DependantValue).Max())
                End If

                If Me.Demo.Series7.Count > 0 Then
                    listOfSeriesMaximum.Add(Me.Demo.Series7.Select(Function(_x) _x.DependantValue).Max())
                End If

                If listOfSeriesMaximum.Count > 0 Then
                    ' The Y axis top is the largest plotted value plus 10%, so a highest ratio
                    ' of 20 gives a YMax of 22. When every point is 0, the axis top is 0. The
                    ' by-role chart sets its own YMax the same way from its Series1.
                    Me.Demo.YMax = listOfSeriesMaximum.Max() + 10 * listOfSeriesMaximum.Max() / 100
                End If

                ' With zero or one clinic, the single-clinic layout is chosen, and each layout
                ' setter clears the other flag.
                If m_ClinicIDs IsNot Nothing AndAlso m_ClinicIDs.Count > 1 Then
                    ShowTotalCaseloadToStaffRatioMultiClinics = True
                Else
                    ShowTotalCaseloadToStaffRatioSingleClinic = True
                End If
        End Select


    End Sub

#End Region
End Class
