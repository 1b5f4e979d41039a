' Builds the statistics screen state for one local agency: it turns shared lookup lists into
' ID-keyed name and alternate-ID tables, then creates six chart view models from them. The
' constructor copies identity fields from the model agency and fills the clinic tables (filtered
' by agency ID) and the agency tables (filtered by state agency ID). It then calls Initialize,
' which passes those tables and the clinic ID list to each chart constructor. Reporting-period,
' month and fiscal-year lookups are shared fields built lazily on first read. Commands open one
' chart's popup, chosen by a string parameter, or publish a navigate-back event.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class LocalAgencyStatistics
    Inherits ViewModelBase

#Region " Private Variables "
    ''' <summary>
    ''' Each chart field is assigned through its property in Initialize, so bound views get a change
    ''' notification whenever the charts are rebuilt.
    ''' </summary>
    Private m_LocalAgencyStatisticsStaffCharts As LocalAgencyStatisticsStaffCharts
    Private m_LocalAgencyStatisticsAppointmentsCharts As LocalAgencyStatisticsAppointmentsCharts
    Private m_LocalAgencyStatisticsCertificationsCharts As LocalAgencyStatisticsCertificationsCharts
    Private m_LocalAgencyStatisticsCaseloadToStaffCharts As LocalAgencyStatisticsCaseloadToStaffCharts
    Private m_LocalAgencyStatisticsFoodCharts As LocalAgencyStatisticsFoodCharts
    Private m_LocalAgencyStatisticsNSACharts As LocalAgencyStatisticsNSACharts

    ''' <summary>
    ''' Kept so the constructor can read StateAgencyID and Clinics after the ID and display name
    ''' have been copied out.
    ''' </summary>
    Private m_LocalAgency As Tormevo.Model.LocalAgency
    ''' <summary>
    ''' Shared lookups are built on the first property read and then reused by every instance for
    ''' the life of the process.
    ''' </summary>
    Private Shared m_ReportingPeriodTypes As Dictionary(Of Integer, String)
    Private Shared m_ReportingMonths As Dictionary(Of Integer, String)
    Private Shared m_FederalFiscalYears As List(Of FiscalYearHelperClass)
    Private Shared m_StateFiscalYears As List(Of FiscalYearHelperClass)
    ''' <summary>
    ''' These four tables stay Nothing when no matching agency or clinic is found, so chart
    ''' constructors can receive Nothing rather than an empty dictionary.
    ''' </summary>
    Private m_LocalAgencyAlternateIDs As Dictionary(Of Integer, String)
    Private m_LocalAgencyNames As Dictionary(Of Integer, String)
    Private m_ClinicAlternateIDs As Dictionary(Of Integer, String)
    Private m_ClinicNames As Dictionary(Of Integer, String)
#End Region

#Region " Constructors "
    Public Sub New(LocalAgency As Tormevo.Model.LocalAgency)
        m_LocalAgency = LocalAgency
        Me.LocalAgencyID = m_LocalAgency.ID
        Me.LocalAgencyName = m_LocalAgency.DisplayName

        ' A Nothing Clinics collection yields 0. This count comes from the model's own Clinics,
        ' while ClinicIDs comes from the AppUserSearch list, so the two can differ.
        Me.NumberOfClinics = If(m_LocalAgency.Clinics IsNot Nothing, m_LocalAgency.Clinics.Count, 0)
        Me.FinanecBillingCode = m_LocalAgency.FinanceBillingCode
        ' ClinicIDs is taken from this filtered list and is an empty list when no clinic matches.
        ' The dictionaries below are only created when at least one clinic matches.
        Dim _Clinics As List(Of Tormevo.Model.Clinic) = AppUserSearch.ClinicNamesAndAlternateIds.Where(Function(_Item) _Item.LocalAgencyID = Me.LocalAgencyID).ToList
        ClinicIDs = _Clinics.Select(Function(_Item) _Item.ID).ToList
        If _Clinics IsNot Nothing AndAlso _Clinics.Count > 0 Then
            m_ClinicAlternateIDs = New Dictionary(Of Integer, String)
            m_ClinicNames = New Dictionary(Of Integer, String)
            For Each _Clinic As Tormevo.Model.Clinic In _Clinics
                ' Dictionary.Add throws ArgumentException on a repeated key, so each clinic ID may
                ' appear at most once among this agency's entries in the lookup list.
                m_ClinicAlternateIDs.Add(_Clinic.ID, _Clinic.AlternateId)
                m_ClinicNames.Add(_Clinic.ID, _Clinic.ClinicName)
            Next
        End If

        ' Collects every local agency sharing this agency's state agency, giving the NSA charts
        ' names and alternate IDs for agency-level comparison.
        Dim _LocalAgencies As List(Of Tormevo.Model.LocalAgency) = AppUserSearch.LocalAgencyNamesAndAlternateIds.Where(Function(_Item) _Item.StateAgencyID = m_LocalAgency.StateAgencyID).ToList
        If _LocalAgencies IsNot Nothing AndAlso _LocalAgencies.Count > 0 Then
            m_LocalAgencyAlternateIDs = New Dictionary(Of Integer, String)
            m_LocalAgencyNames = New Dictionary(Of Integer, String)
            For Each _LocalAgency As Tormevo.Model.LocalAgency In _LocalAgencies
                m_LocalAgencyAlternateIDs.Add(_LocalAgency.ID, _LocalAgency.AlternateId)
                m_LocalAgencyNames.Add(_LocalAgency.ID, _LocalAgency.LocalAgencyName)
            Next
        End If
        ' Must run after the tables and ClinicIDs are filled, because Initialize hands them to the
        ' chart constructors.
        Initialize()
    End Sub

    ''' <summary>
    ''' Can be called again to replace all six chart objects; each assignment raises a
    ''' property-changed notification for its chart.
    ''' </summary>
    Public Sub Initialize()
        ' The NSA chart receives agency-level tables. The other five receive clinic IDs and clinic
        ' tables, and the food chart takes ClinicIDs before the agency ID.
        Me.LocalAgencyStatisticsNSACharts = New LocalAgencyStatisticsNSACharts(Me.LocalAgencyID, m_LocalAgencyAlternateIDs, m_LocalAgencyNames)
        Me.LocalAgencyStatisticsFoodCharts = New LocalAgencyStatisticsFoodCharts(Me.ClinicIDs, Me.LocalAgencyID, m_ClinicAlternateIDs, m_ClinicNames)
        Me.LocalAgencyStatisticsStaffCharts = New LocalAgencyStatisticsStaffCharts(Me.LocalAgencyID, Me.ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
        Me.LocalAgencyStatisticsCaseloadToStaffCharts = New LocalAgencyStatisticsCaseloadToStaffCharts(Me.LocalAgencyID, Me.ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
        Me.LocalAgencyStatisticsCertificationsCharts = New LocalAgencyStatisticsCertificationsCharts(Me.LocalAgencyID, Me.ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
        Me.LocalAgencyStatisticsAppointmentsCharts = New LocalAgencyStatisticsAppointmentsCharts(Me.LocalAgencyID, Me.ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property ClinicAlternateIDs As Dictionary(Of Integer, String)
        Get
            Return m_ClinicAlternateIDs
        End Get
    End Property

    Public ReadOnly Property ClinicNames As Dictionary(Of Integer, String)
        Get
            Return m_ClinicNames
        End Get
    End Property

    Public ReadOnly Property LocalAgencyAlternateIDs As Dictionary(Of Integer, String)
        Get
            Return m_LocalAgencyAlternateIDs
        End Get
    End Property

    Public ReadOnly Property LocalAgencyNames As Dictionary(Of Integer, String)
        Get
            Return m_LocalAgencyNames
        End Get
    End Property

    ''' <summary>
    ''' Keys 1 to 3 are the values a selection binds to, and the strings are what the user sees.
    ''' </summary>
    Public Shared ReadOnly Property ReportingPeriodTypes As Dictionary(Of Integer, String)
        Get
            If m_ReportingPeriodTypes Is Nothing Then
                m_ReportingPeriodTypes = New Dictionary(Of Integer, String)
                m_ReportingPeriodTypes.Add(1, "Current Month-To-Date")
                m_ReportingPeriodTypes.Add(2, "State Fiscal Year")
                m_ReportingPeriodTypes.Add(3, "Federal Fiscal Year")
            End If
            Return m_ReportingPeriodTypes
        End Get
    End Property

    Public Shared ReadOnly Property ReportingMonths As Dictionary(Of Integer, String)
        Get
            If m_ReportingMonths Is Nothing Then
                m_ReportingMonths = New Dictionary(Of Integer, String)
                ' "All" uses key 13 so it cannot collide with the month numbers 1 to 12.
                m_ReportingMonths.Add(13, "All")
                m_ReportingMonths.Add(1, "Jan")
                m_ReportingMonths.Add(2, "Feb")
                m_ReportingMonths.Add(3, "Mar")
                m_ReportingMonths.Add(4, "Apr")
                m_ReportingMonths.Add(5, "May")
                m_ReportingMonths.Add(6, "Jun")
                m_ReportingMonths.Add(7, "Jul")
                m_ReportingMonths.Add(8, "Aug")
                m_ReportingMonths.Add(9, "Sep")
                m_ReportingMonths.Add(10, "Oct")
                m_ReportingMonths.Add(11, "Nov")
                m_ReportingMonths.Add(12, "Dec")
            End If
            Return m_ReportingMonths
        End Get
    End Property

    Public Shared ReadOnly Property FederalFiscalYears As List(Of FiscalYearHelperClass)
        Get
            If m_FederalFiscalYears Is Nothing Then
                ' Federal fiscal years are sorted by start year, newest first, and wrapped for
                ' display. The list is cached after the first read, so years added to the source
                ' later are not picked up by this process.
                m_FederalFiscalYears = New List(Of FiscalYearHelperClass)(Tormevo.Model.FiscalYear.GetFederal.OrderByDescending(Function(x) x.StartDate.Year).Select(Function(x) New FiscalYearHelperClass(x)))
            End If
            Return m_FederalFiscalYears
        End Get
    End Property

    Public Shared ReadOnly Property StateFiscalYears As List(Of FiscalYearHelperClass)
        Get
            If m_StateFiscalYears Is Nothing Then
                ' Same caching and newest-first ordering as the federal list, drawn from the state
                ' fiscal years.
                m_StateFiscalYears = New List(Of FiscalYearHelperClass)(Tormevo.Model.FiscalYear.GetState.OrderByDescending(Function(x) x.StartDate.Year).Select(Function(x) New FiscalYearHelperClass(x)))
            End If
            Return m_StateFiscalYears
        End Get
    End Property

    ''' <summary>
    ''' Each chart setter raises PropertyChanged with the property name as a string literal, so
    ''' renaming a property means updating its string too.
    ''' </summary>
    Public Property LocalAgencyStatisticsStaffCharts As LocalAgencyStatisticsStaffCharts
        Get
            Return Me.m_LocalAgencyStatisticsStaffCharts
        End Get
        Set(value As LocalAgencyStatisticsStaffCharts)
            Me.m_LocalAgencyStatisticsStaffCharts = value
            Me.RaisePropertyChanged("LocalAgencyStatisticsStaffCharts")
        End Set
    End Property

    Public Property LocalAgencyStatisticsAppointmentsCharts As LocalAgencyStatisticsAppointmentsCharts
        Get
            Return Me.m_LocalAgencyStatisticsAppointmentsCharts
        End Get
        Set(value As LocalAgencyStatisticsAppointmentsCharts)
            Me.m_LocalAgencyStatisticsAppointmentsCharts = value
            Me.RaisePropertyChanged("LocalAgencyStatisticsAppointmentsCharts")
        End Set
    End Property

    Public Property LocalAgencyStatisticsCertificationsCharts As LocalAgencyStatisticsCertificationsCharts
        Get
            Return Me.m_LocalAgencyStatisticsCertificationsCharts
        End Get
        Set(value As LocalAgencyStatisticsCertificationsCharts)
            Me.m_LocalAgencyStatisticsCertificationsCharts = value
            Me.RaisePropertyChanged("LocalAgencyStatisticsCertificationsCharts")
        End Set
    End Property

    Public Property LocalAgencyStatisticsCaseloadToStaffCharts As LocalAgencyStatisticsCaseloadToStaffCharts
        Get
            Return Me.m_LocalAgencyStatisticsCaseloadToStaffCharts
        End Get
        Set(value As LocalAgencyStatisticsCaseloadToStaffCharts)
            Me.m_LocalAgencyStatisticsCaseloadToStaffCharts = value
            Me.RaisePropertyChanged("LocalAgencyStatisticsCaseloadToStaffCharts")
        End Set
    End Property

    Public Property LocalAgencyStatisticsFoodCharts As LocalAgencyStatisticsFoodCharts
        Get
            Return Me.m_LocalAgencyStatisticsFoodCharts
        End Get
        Set(value As LocalAgencyStatisticsFoodCharts)
            Me.m_LocalAgencyStatisticsFoodCharts = value
            Me.RaisePropertyChanged("LocalAgencyStatisticsFoodCharts")
        End Set
    End Property

    Public Property LocalAgencyStatisticsNSACharts As LocalAgencyStatisticsNSACharts
        Get
            Return Me.m_LocalAgencyStatisticsNSACharts
        End Get
        Set(value As LocalAgencyStatisticsNSACharts)
            Me.m_LocalAgencyStatisticsNSACharts = value
            Me.RaisePropertyChanged("LocalAgencyStatisticsNSACharts")
        End Set
    End Property

#End Region

#Region " Autoproperties "
    ''' <summary>
    ''' Assigned once in the constructor, so it is never Nothing afterwards, though it may be empty.
    ''' </summary>
    Public Property ClinicIDs As List(Of Integer)
    Public Property LocalAgencyID As Integer
    Public Property LocalAgencyName As String
    ''' <summary>
    ''' The name is used as it stands, so binding paths must spell it the same way.
    ''' </summary>
    Public Property FinanecBillingCode As String
    ''' <summary>
    ''' Declared nullable, but the constructor always assigns a number, with 0 when Clinics is
    ''' Nothing.
    ''' </summary>
    Public Property NumberOfClinics As Integer?
#End Region

#Region " Commands "
    ''' <summary>
    ''' A new RelayCommand is created on each read. Its can-execute check calls
    ''' SecurityManager.HasAccess with a fixed code and True, so the command is enabled only when
    ''' that check passes.
    ''' </summary>
    Public ReadOnly Property ViewDemoChart() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnViewDemoChart, Function(x) SecurityManager.HasAccess(60071, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' No can-execute delegate is given, so the command is always enabled.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region " Command Functions "
    Private Sub OnCancel(e As Object)
        ' The event is published with a Nothing payload, and its subscribers carry out the
        ' navigation.
        Dim _Event As NavigationManagerNavigateBackEvent = EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)
        _Event.Publish(Nothing)
    End Sub

    Private Sub OnViewDemoChart(e As Object)
        ' The parameter must not be Nothing, since calling ToString on it would throw. For
        ' example, "FoodCost" sets ShowPopup on the food charts, while a key matching no case does
        ' nothing. Each case assumes Initialize has already created that chart.
        Select Case e.ToString
            Case "StaffByCategory"
                Me.LocalAgencyStatisticsStaffCharts.ShowPopup = True
            Case "Appointments"
                Me.LocalAgencyStatisticsAppointmentsCharts.ShowPopup = True
            Case "Certifications"
                Me.LocalAgencyStatisticsCertificationsCharts.ShowPopup = True
            Case "CaseloadToStaff"
                Me.LocalAgencyStatisticsCaseloadToStaffCharts.ShowPopup = True
            Case "FoodCost"
                Me.LocalAgencyStatisticsFoodCharts.ShowPopup = True
            Case "NSACost"
                Me.LocalAgencyStatisticsNSACharts.ShowPopup = True
        End Select
    End Sub
#End Region

End Class
