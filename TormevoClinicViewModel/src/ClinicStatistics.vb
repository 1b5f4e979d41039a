' View model for a clinic statistics screen that holds five chart view models (space, food,
' caseload-to-staff ratio, certifications, appointments), all built from one clinic and from
' lookups of the clinics in its local agency. The constructor copies the clinic's ID and display
' name and filters the cached clinic list by local agency to get an ID list and two ID-keyed
' dictionaries. It then calls Initialize, which builds the charts from that state and can be
' called again later to rebuild them. Shared lookup tables are filled on first read and supply
' reporting-period types, month names and fiscal-year lists. Commands navigate back through the
' event aggregator or open one chart's popup, chosen by a string key.
Imports System.Reflection
Imports Tormevo.Model
Imports Tormevo.Framework.Composite
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.XferCode
Imports System.Windows.Input
Imports System.Data.Entity
Imports Tormevo.ProxyService
Imports Tormevo.Common.WebServices
Imports Tormevo.Clinic.Framework
Imports Tormevo.Logging
Imports System.ServiceModel

Public Class ClinicStatistics
       Inherits ViewModelBase

#Region "Private Member Variables"

       Private m_ClinicStatisticsAppointmentsCharts As ClinicStatisticsAppointmentsCharts
       Private m_ClinicStatisticsCertificationsCharts As ClinicStatisticsCertificationsCharts
       Private m_ClinicStatisticsCaseloadToStaffRatioCharts As ClinicStatisticsCaseloadToStaffRatioCharts
       Private m_ClinicStatisticsFoodCharts As ClinicStatisticsFoodCharts
       Private m_ClinicStatisticsSpaceCharts As ClinicStatisticsSpaceCharts
       Private m_Clinic As Tormevo.Model.Clinic
       ''' <summary>
       ''' Shared fields are filled once by their property getters on first read, and then every
       ''' instance reuses the same objects.
       ''' </summary>
       Private Shared m_ReportingPeriodTypes As Dictionary(Of Integer, String)
       Private Shared m_ReportingMonths As Dictionary(Of Integer, String)
       Private m_ClinicAlternateIDs As Dictionary(Of Integer, String)
       Private Shared m_FederalFiscalYears As List(Of FiscalYearHelperClass)
       Private Shared m_StateFiscalYears As List(Of FiscalYearHelperClass)
       Private m_ClinicNames As Dictionary(Of Integer, String)

#End Region

#Region "Constructor"
       Public Sub New(ByVal Clinic As Tormevo.Model.Clinic)
           ' Set Member Variable
           m_Clinic = Clinic

           ' ClinicID must be set before Initialize runs, because Initialize passes it to every
           ' chart constructor.
           ClinicID = m_Clinic.ID
           ClinicName = m_Clinic.DisplayName
           Dim clinicNamesAndAlternateIds As List(Of Tormevo.Model.Clinic) = AppUserSearch.ClinicNamesAndAlternateIds
           ' Only clinics with the same LocalAgencyID as this clinic are kept, so the charts can
           ' compare this clinic with the other clinics of its agency.
           Dim clinicNames As List(Of Tormevo.Model.Clinic) = clinicNamesAndAlternateIds.Where(Function(_Item) _Item.LocalAgencyID = m_Clinic.LocalAgencyID).ToList()
           ' ClinicIDs is assigned even when no clinic matched, in which case it is an empty list.
           ClinicIDs = clinicNames.Select(Function(_Item) _Item.ID).ToList()
           ' When nothing matched, both dictionaries stay Nothing, and Initialize passes Nothing
           ' to the charts.
           If clinicNames IsNot Nothing AndAlso clinicNames.Count > 0 Then
               m_ClinicAlternateIDs = New Dictionary(Of Integer, String)
               For Each clinicItem As Tormevo.Model.Clinic In clinicNames
                   ' Dictionary.Add throws on a repeated key, so two clinics with the same ID in
                   ' the filtered list would stop construction here.
                   m_ClinicAlternateIDs.Add(clinicItem.ID, clinicItem.AlternateId)
               Next

               m_ClinicNames = New Dictionary(Of Integer, String)
               For Each clinicItem As Tormevo.Model.Clinic In clinicNames
                   m_ClinicNames.Add(clinicItem.ID, clinicItem.ClinicName)
               Next
           End If

           ' The charts are built only after ClinicID, ClinicIDs and both dictionaries are set,
           ' since they receive all four.
           Initialize()
       End Sub
#End Region

#Region "Public Methods"

       ' We will need this to refresh the charts when we 'cache' this for the stats screen, so it will persist
       ' as we navigate away, and come back to it.
       Public Sub Initialize()
           ' Each setter raises PropertyChanged, so bound views switch to the new chart instances
           ' when Initialize runs again.
           ClinicStatisticsSpaceCharts = New ClinicStatisticsSpaceCharts(ClinicID, ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
           ClinicStatisticsFoodCharts = New ClinicStatisticsFoodCharts(ClinicID, ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
           ClinicStatisticsCaseloadToStaffRatioCharts = New ClinicStatisticsCaseloadToStaffRatioCharts(ClinicID, ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
           ClinicStatisticsCertificationsCharts = New ClinicStatisticsCertificationsCharts(ClinicID, ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
           ClinicStatisticsAppointmentsCharts = New ClinicStatisticsAppointmentsCharts(ClinicID, ClinicIDs, m_ClinicAlternateIDs, m_ClinicNames)
       End Sub

#End Region

#Region "Properties"

       Public ReadOnly Property ModelClinic() As Tormevo.Model.Clinic
           Get
               Return m_Clinic
           End Get
       End Property

       Public Shared ReadOnly Property ReportingPeriodTypes As Dictionary(Of Integer, String)
           Get
               ' Built on the first read only; for example, ReportingPeriodTypes(3) gives the
               ' federal fiscal year option.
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
                   ' Key 13 stands for all months and lies outside the 1 to 12 range used for the
                   ' named months.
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

       Public ReadOnly Property ClinicAlternateIDs() As Dictionary(Of Integer, String)
           Get
               Return m_ClinicAlternateIDs
           End Get
       End Property

       Public ReadOnly Property ClinicNames() As Dictionary(Of Integer, String)
           Get
               Return m_ClinicNames
           End Get
       End Property

       Public Shared ReadOnly Property FederalFiscalYears As List(Of FiscalYearHelperClass)
           Get
               If m_FederalFiscalYears Is Nothing Then
                   ' Sorted by start year, descending, so the fiscal year that starts latest is
                   ' first in the list; the list is built once and is not reloaded for later
                   ' fiscal years.
                   m_FederalFiscalYears = New List(Of FiscalYearHelperClass)(From x In Tormevo.Model.FiscalYear.GetFederal() Order By x.StartDate.Year Descending Select New FiscalYearHelperClass(x))
               End If
               Return m_FederalFiscalYears
           End Get
       End Property

       Public Shared ReadOnly Property StateFiscalYears As List(Of FiscalYearHelperClass)
           Get
               If m_StateFiscalYears Is Nothing Then
                   m_StateFiscalYears = New List(Of FiscalYearHelperClass)(From x In Tormevo.Model.FiscalYear.GetState() Order By x.StartDate.Year Descending Select New FiscalYearHelperClass(x))
               End If
               Return m_StateFiscalYears
           End Get
       End Property

       ''' <summary>
       ''' Each chart setter raises PropertyChanged with its own property name, so the screen
       ''' rebinds when Initialize replaces a chart.
       ''' </summary>
       Public Property ClinicStatisticsAppointmentsCharts() As ClinicStatisticsAppointmentsCharts
           Get
               Return m_ClinicStatisticsAppointmentsCharts
           End Get
           Set(ByVal value As ClinicStatisticsAppointmentsCharts)
               m_ClinicStatisticsAppointmentsCharts = value
               RaisePropertyChanged("ClinicStatisticsAppointmentsCharts")
           End Set
       End Property

       Public Property ClinicStatisticsCertificationsCharts() As ClinicStatisticsCertificationsCharts
           Get
               Return m_ClinicStatisticsCertificationsCharts
           End Get
           Set(ByVal value As ClinicStatisticsCertificationsCharts)
               m_ClinicStatisticsCertificationsCharts = value
               RaisePropertyChanged("ClinicStatisticsCertificationsCharts")
           End Set
       End Property

       Public Property ClinicStatisticsCaseloadToStaffRatioCharts() As ClinicStatisticsCaseloadToStaffRatioCharts
           Get
               Return m_ClinicStatisticsCaseloadToStaffRatioCharts
           End Get
           Set(ByVal value As ClinicStatisticsCaseloadToStaffRatioCharts)
               m_ClinicStatisticsCaseloadToStaffRatioCharts = value
               RaisePropertyChanged("ClinicStatisticsCaseloadToStaffRatioCharts")
           End Set
       End Property

       Public Property ClinicStatisticsFoodCharts() As ClinicStatisticsFoodCharts
           Get
               Return m_ClinicStatisticsFoodCharts
           End Get
           Set(ByVal value As ClinicStatisticsFoodCharts)
               m_ClinicStatisticsFoodCharts = value
               RaisePropertyChanged("ClinicStatisticsFoodCharts")
           End Set
       End Property

       Public Property ClinicStatisticsSpaceCharts() As ClinicStatisticsSpaceCharts
           Get
               Return m_ClinicStatisticsSpaceCharts
           End Get
           Set(ByVal value As ClinicStatisticsSpaceCharts)
               m_ClinicStatisticsSpaceCharts = value
               RaisePropertyChanged("ClinicStatisticsSpaceCharts")
           End Set
       End Property

       ''' <summary>
       ''' These auto-properties raise no change notification; a new ClinicIDs value reaches the
       ''' charts only when Initialize is called again.
       ''' </summary>
       Public Property ClinicIDs As List(Of Integer)

       Public Property ClinicID As Integer

       Public Property ClinicName As String

#End Region

#Region "Commands"

       ' View demo chart
       Public ReadOnly Property ViewDemoChart() As ICommand
           Get
               ' A new RelayCommand is created on each read; it can run only when the user has
               ' access to the demo charts, and its parameter is the chart key that
               ' OnViewDemoChart matches.
               Return New RelayCommand(Sub(Status) OnViewDemoChart(Status), Function(obj) SecurityManager.HasAccess(XferCode.DemoCharts, True))
           End Get
       End Property

#End Region

#Region "Command Actions"
       Public ReadOnly Property BPCancelCommand As ICommand
           Get
               ' There is no CanExecute check, so going back is always possible.
               Return New RelayCommand(Sub(Information) OnCancel(Information))
           End Get
       End Property

       Private Sub OnCancel(ByVal e As Object)
           ' Publishes the navigate-back event with no payload; the navigation manager that
           ' subscribes to it does the actual move.
           EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
       End Sub

       Private Sub OnViewDemoChart(ByVal e As Object)
           ' Open Demo Chart
           Select Case e.ToString
               Case "ClinicSpace"
                   ' Setting ShowPopup on the chart view model opens its demo popup; this needs
                   ' Initialize to have already built the chart.
                   Me.ClinicStatisticsSpaceCharts.ShowPopup = True
               Case "Appointments"
                   Me.ClinicStatisticsAppointmentsCharts.ShowPopup = True
               Case "Certifications"
                   Me.ClinicStatisticsCertificationsCharts.ShowPopup = True
               Case "CaseloadToStaffRatio"
                   Me.ClinicStatisticsCaseloadToStaffRatioCharts.ShowPopup = True
               Case "FoodCost"
                   Me.ClinicStatisticsFoodCharts.ShowPopup = True
           End Select

       End Sub
#End Region

   End Class
