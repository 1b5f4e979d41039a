' Shows per-function totals for one clinic and local agency over a single day or a date range. The
' constructor stores the filter and selection, then runs the aggregate query through a
' FunctionalStatistics instance. Each result is wrapped as an AggregateFunctionVM, which formats
' the aggregate and average times as hh:mm:ss text. The cancel command publishes a navigate-back
' event.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public Class FunctionalStatisticsVM
    Inherits ViewModelBase

    Private m_SelectedDate As Date?
    Private m_StartDate As Date?
    Private m_EndDate As Date?
    Private m_AggregateFunctions As ObservableCollection(Of AggregateFunctionVM)
    ''' <summary>
    ''' Used only as the object the constructor runs the aggregate query on.
    ''' </summary>
    Private m_FunctionalStatistics As New FunctionalStatistics
    Private m_SelectedLocalAgency As LocalAgencyStatisticsVM
    Private m_SelectedClinic As ClinicStatisticsVM

    Public Property SelectedDate As Date?
        Get
            Return m_SelectedDate
        End Get
        Set(value As Date?)
            m_SelectedDate = value
            ' Same exclusive rule as the appointment view: a given single date clears the range, a
            ' given start or end clears the single date, and all three names are raised.
            If value.HasValue Then
                m_StartDate = Nothing
                m_EndDate = Nothing
            End If
            RaisePropertyChanged("SelectedDate", "StartDate", "EndDate")
        End Set
    End Property

    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(value As Date?)
            m_StartDate = value
            If value.HasValue Then m_SelectedDate = Nothing
            RaisePropertyChanged("SelectedDate", "StartDate", "EndDate")
        End Set
    End Property

    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(value As Date?)
            m_EndDate = value
            If value.HasValue Then m_SelectedDate = Nothing
            RaisePropertyChanged("SelectedDate", "StartDate", "EndDate")
        End Set
    End Property
    ''' <summary>
    ''' Short-date text of the single date, else the From-To range, else Nothing.
    ''' </summary>
    Public ReadOnly Property DateRange As String
        Get
            If Me.SelectedDate.HasValue = True Then
                Return Format(Me.SelectedDate, "d").ToString()
            ElseIf Me.StartDate.HasValue = True Then
                Return "From " & Format(Me.StartDate, "d").ToString() & " To " & Format(Me.EndDate, "d").ToString()
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property LocalAgencyName As String
        Get
            If Not SelectedLocalAgency Is Nothing Then
                Return SelectedLocalAgency.LocalAgencyName
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ClinicName As String
        Get
            If Not SelectedClinic Is Nothing Then
                Return SelectedClinic.ClinicName
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' No change notification is raised here, so LocalAgencyName and ClinicName are not
    ''' re-announced.
    ''' </summary>
    Public Property SelectedLocalAgency As LocalAgencyStatisticsVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As LocalAgencyStatisticsVM)
            m_SelectedLocalAgency = value
        End Set
    End Property

    Public Property SelectedClinic As ClinicStatisticsVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicStatisticsVM)
            m_SelectedClinic = value
        End Set
    End Property

    Public Property AggregateFunctions As ObservableCollection(Of AggregateFunctionVM)
        Get
            Return m_AggregateFunctions
        End Get
        Set(value As ObservableCollection(Of AggregateFunctionVM))
            m_AggregateFunctions = value
            RaisePropertyChanged("AggregateFunctions")
        End Set
    End Property

    ''' <summary>
    ''' Setters run in order single date, start, end, so a non-null start or end drops a passed
    ''' single date from the properties.
    ''' </summary>
    Public Sub New(Selecteddate As Date?, Startdate As Date?, Enddate As Date?, Clinic As ClinicStatisticsVM, LAgency As LocalAgencyStatisticsVM)
        Me.SelectedDate = Selecteddate
        Me.StartDate = Startdate
        Me.EndDate = Enddate
        SelectedLocalAgency = LAgency
        SelectedClinic = Clinic

        ' The query receives the constructor arguments as given, not the properties the setters
        ' may have cleared, and it reads the IDs of LAgency and the selected clinic.
        Dim PerformanceReport As List(Of FunctionalStatistics) = m_FunctionalStatistics.GetAggregateRecordsForAllFunctions(Selecteddate, Startdate, Enddate, LAgency.LocalAgencyID, SelectedClinic.ClinicID).ToList()
        ' AggregateFunctions is replaced as a whole so its setter notifies the view.
        Me.AggregateFunctions = New ObservableCollection(Of AggregateFunctionVM)(PerformanceReport.Select(Function(_Item) New AggregateFunctionVM(_Item)))
    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' A new RelayCommand is built on each read.
            Return New RelayCommand(AddressOf OnCancelFunctionalStatisticsCommand)
        End Get
    End Property

    Private Sub OnCancelFunctionalStatisticsCommand(param As Object)

        ' No exception handling here, so an exception while publishing reaches the command caller.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

End Class

''' <summary>
''' Read-only formatting wrapper over one FunctionalStatistics result.
''' </summary>
Public Class AggregateFunctionVM

    Dim m_FunctionalStats As FunctionalStatistics


    Public Sub New(FunctionalStats As FunctionalStatistics)
        Me.m_FunctionalStats = FunctionalStats
    End Sub
    Public ReadOnly Property FunctionName As String
        Get
            Return m_FunctionalStats.FunctionName
        End Get
    End Property
    Public ReadOnly Property AggregateTime As String
        Get
            ' AggregateTime is whole seconds. Hours come from truncated TotalHours, so 90061
            ' seconds shows 25:01:01.
            Dim Time As New TimeSpan(0, 0, m_FunctionalStats.AggregateTime)
            Return Int(Time.TotalHours).ToString("00") & ":" & Time.Minutes.ToString("00") & ":" & Time.Seconds.ToString("00")
        End Get
    End Property
    Public ReadOnly Property FunctionFrequency As Long
        Get
            Return m_FunctionalStats.FunctionFrequency
        End Get
    End Property
    Public ReadOnly Property AverageTime As String
        Get
            ' AverageFunctionTime is read through Value as seconds and converted to ticks, and the
            ' Hours component is formatted; for example, 3725 seconds shows 01:02:05.
            Dim Ticks As Long = TimeSpan.TicksPerSecond * m_FunctionalStats.AverageFunctionTime.Value
            Dim Time As New TimeSpan(Ticks)
            Return Time.Hours.ToString("00") & ":" & Time.Minutes.ToString("00") & ":" & Time.Seconds.ToString("00")
        End Get
    End Property
End Class
