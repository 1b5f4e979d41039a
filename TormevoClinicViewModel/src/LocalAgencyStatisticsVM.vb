' Wraps WorkflowStatistics records as a three-level grid: agency rows hold clinic rows, which hold
' appointment-type rows. Each level formats the same three averages as hh:mm:ss text and reads its
' name fields straight from the wrapped record. The agency row keeps the date filters it was built
' with. It passes them, along with the chosen clinic and itself, to the statistics screens it
' opens by publishing a navigation event. Expanding or collapsing an agency row pushes the same
' state to each of its clinic rows, so ClinicStatistics must be filled before IsExpanded is set.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model


'This class represents the local agency row in the Statistics
'grid on the home page in Tormevo.
Public Class LocalAgencyStatisticsVM : Inherits ViewModelBase
    Dim m_ClinicStatistics As ObservableCollection(Of ClinicStatisticsVM)
    Dim m_SelectedClinic As ClinicStatisticsVM
    Dim m_ShowFunctionalStatistics As Boolean
    Dim m_WFStatistics As WorkflowStatistics
    Dim m_IsExpanded As Boolean

    ''' <summary>
    ''' The dates are stored only to be handed on to the screens the commands open; nothing in this
    ''' class filters by them.
    ''' </summary>
    Public Sub New(ByVal WFStatistics As WorkflowStatistics, ByVal Selecteddate As Date?, ByVal Startdate As Date?, ByVal Enddate As Date?)
        m_WFStatistics = WFStatistics
        Me.SelectedDate = Selecteddate
        Me.StartDate = Startdate
        Me.EndDate = Enddate
    End Sub

    Public Property SelectedDate As Date?

    Public Property StartDate As Date?

    Public Property EndDate As Date?


    Public ReadOnly Property AverageTotalAppointmentTime As String
        Get
            Dim _time As TimeSpan
            ' The appointment average is read as minutes, while the wait and service averages
            ' below are read as seconds. CLng rounds to whole ticks. Example: 90.5 minutes is 1 h
            ' 30 min 30 s, shown as 01:30:30.
            _time = New TimeSpan(CLng(m_WFStatistics.AverageTotalAppointmentTime * TimeSpan.TicksPerMinute))
            ' Hours come from TotalHours truncated by Int, so they run past 24 instead of
            ' wrapping: 26 hours shows as 26 and 100 hours as 100. Minutes and Seconds are only
            ' the remainder parts.
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AverageTotalWaitTime As String
        Get
            ' Example: 3725 seconds is 1 h 2 min 5 s, giving 01:02:05. Fractions of a second are
            ' dropped from the text.
            Dim _time As TimeSpan = New TimeSpan(CLng(m_WFStatistics.AverageTotalWaitTime * TimeSpan.TicksPerSecond))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AverageTotalServiceTime As String
        Get
            Dim _time As TimeSpan = New TimeSpan(CLng(m_WFStatistics.AverageTotalServiceTime * TimeSpan.TicksPerSecond))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property LocalAgencyName As String
        Get
            Return m_WFStatistics.LocalAgencyName
        End Get
    End Property

    Public ReadOnly Property LocalAgencyID As Integer?
        Get
            Return m_WFStatistics.LocalAgencyID
        End Get
    End Property

    Public Property ClinicStatistics As ObservableCollection(Of ClinicStatisticsVM)
        Get
            Return m_ClinicStatistics
        End Get
        Set(value As ObservableCollection(Of ClinicStatisticsVM))
            m_ClinicStatistics = value
            RaisePropertyChanged("ClinicStatistics")
        End Set
    End Property

    Public Property SelectedClinic As ClinicStatisticsVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicStatisticsVM)
            m_SelectedClinic = value
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property


    'The below property binds to the expander on the page that shows the statistics rows for the local agency.
    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(value As Boolean)
            m_IsExpanded = value
            ' Both branches give every clinic row the new value. If the collection is Nothing, the
            ' loop throws before the change is raised.
            If value = True Then
                For Each _cstatistics As ClinicStatisticsVM In ClinicStatistics
                    _cstatistics.IsExpanded = True
                Next
            Else
                For Each _cstatistics As ClinicStatisticsVM In ClinicStatistics
                    _cstatistics.IsExpanded = False
                Next

            End If
            RaisePropertyChanged("IsExpanded")
        End Set
    End Property


    'Command called from XAML pointing to the old appointment list screen.
    Public ReadOnly Property ViewAppointmentsCommand As ICommand
        Get
            ' A new command object is returned each time the binding reads the property.
            Return New RelayCommand(AddressOf OnViewAppointmentsCommand)
        End Get
    End Property

    'Commands called from XAML pointing to the new statistics report screens.
    Public ReadOnly Property ViewFunctionalStatisticsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewFunctionalStatisticsCommand)
        End Get
    End Property


    Private Sub OnViewAppointmentsCommand(ByVal param As Object)
        ' CType throws if the parameter is not a ClinicStatisticsVM. Nothing passes through,
        ' leaving SelectedClinic empty for the target screen.
        SelectedClinic = CType(param, ClinicStatisticsVM)

        ' The payload names the view and carries a ready-built view model. Whatever subscribes to
        ' the navigation event does the actual screen switch.
        Dim message = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As NavMgrNavigationPayload = New NavMgrNavigationPayload
        payload.View = "AppointmentStatistics"
        ' Passing Me gives the report screen a reference back to this agency row along with the
        ' clinic and the date filters.
        payload.ViewModel = New AppointmentStatisticsVM(SelectedDate, StartDate, EndDate, SelectedClinic, Me)
        message.Publish(payload)
    End Sub

    Private Sub OnViewFunctionalStatisticsCommand(ByVal param As Object)
        SelectedClinic = CType(param, ClinicStatisticsVM)

        Dim message = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As NavMgrNavigationPayload = New NavMgrNavigationPayload
        payload.View = "FunctionalStatistics"
        ' Same flow as the appointments command; only the view name and the view model type
        ' differ.
        payload.ViewModel = New FunctionalStatisticsVM(SelectedDate, StartDate, EndDate, SelectedClinic, Me)
        message.Publish(payload)
    End Sub
End Class


'This class represents the clinic rows in the Statistics grid on the home
'page of Tormevo.
Public Class ClinicStatisticsVM : Inherits ViewModelBase
    Dim m_WFStatistics As WorkflowStatistics
    ''' <summary>
    ''' Starts as an empty list, so bindings see no rows rather than Nothing. Adding items raises no
    ''' change notice; only replacing the list through the property does.
    ''' </summary>
    Dim m_ClinicAppointmentTypeStatistics As New List(Of ClinicAppointmentTypeStatisticsVM)
    Dim m_IsExpanded As Boolean

    'Default constructor needed for the grid in the XAML.
    Public Sub New()
        ' An empty record keeps the getters from dereferencing Nothing when the grid creates a row
        ' itself.
        m_WFStatistics = New WorkflowStatistics
    End Sub

    Public Sub New(ByVal WFStatistics As WorkflowStatistics)
        m_WFStatistics = WFStatistics
    End Sub

    Public ReadOnly Property AverageTotalAppointmentTime As String
        Get
            Dim _time As TimeSpan
            _time = New TimeSpan(CLng(m_WFStatistics.AverageTotalAppointmentTime * TimeSpan.TicksPerMinute))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AverageTotalWaitTime As String
        Get
            Dim _time As TimeSpan = New TimeSpan(CLng(m_WFStatistics.AverageTotalWaitTime * TimeSpan.TicksPerSecond))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AverageTotalServiceTime As String
        Get
            Dim _time As TimeSpan = New TimeSpan(CLng(m_WFStatistics.AverageTotalServiceTime * TimeSpan.TicksPerSecond))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public Property ClinicAppointmentTypeStatistics As List(Of ClinicAppointmentTypeStatisticsVM)
        Get
            Return m_ClinicAppointmentTypeStatistics
        End Get
        Set(value As List(Of ClinicAppointmentTypeStatisticsVM))
            m_ClinicAppointmentTypeStatistics = value
            RaisePropertyChanged("ClinicAppointmentTypeStatistics")
        End Set
    End Property

    Public ReadOnly Property ClinicName As String
        Get
            Return m_WFStatistics.ClinicName
        End Get
    End Property

    Public ReadOnly Property ClinicID As Integer?
        Get
            Return New Integer?(m_WFStatistics.ClinicID)
        End Get
    End Property

    'The below property binds to the expander on the page that shows the statistics rows for appointment types
    'for the clinics.
    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(value As Boolean)
            ' Does not cascade further, because appointment-type rows have no expand state.
            m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
        End Set
    End Property

End Class

'This class represents the appointment type rows of the grid on the home page.
Public Class ClinicAppointmentTypeStatisticsVM : Inherits ViewModelBase
    ''' <summary>
    ''' Leaf rows use the same time formatting as the rows above and add the appointment type name.
    ''' </summary>
    Dim m_WFStatistics As WorkflowStatistics

    Public Sub New(ByVal WFStatistics As WorkflowStatistics)
        m_WFStatistics = WFStatistics
    End Sub

    Public ReadOnly Property AverageTotalAppointmentTime As String
        Get
            Dim _time As TimeSpan
            _time = New TimeSpan(CLng(m_WFStatistics.AverageTotalAppointmentTime * TimeSpan.TicksPerMinute))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AverageTotalWaitTime As String
        Get
            Dim _time As TimeSpan = New TimeSpan(CLng(m_WFStatistics.AverageTotalWaitTime * TimeSpan.TicksPerSecond))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AverageTotalServiceTime As String
        Get
            Dim _time As TimeSpan = New TimeSpan(CLng(m_WFStatistics.AverageTotalServiceTime * TimeSpan.TicksPerSecond))
            Return Int(_time.TotalHours).ToString("00") & ":" & _time.Minutes.ToString("00") & ":" & _time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property AppointmentType As String
        Get
            Return m_WFStatistics.AppointmentTypeName
        End Get
    End Property

End Class
