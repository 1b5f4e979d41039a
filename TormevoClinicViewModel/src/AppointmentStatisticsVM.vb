' Loads the appointment list for one clinic and local agency, over either a single day or a date
' range, and builds the step-by-step workflow timings of an appointment when its row is selected.
' AppointmentStatisticsVM holds the date filter and the chosen clinic and agency. In Initialize it
' queries WorkflowTiming for WorkFlowReport rows and wraps each one in an AppointmentVM, looking
' up the type name in the cached appointment type list. Selecting an AppointmentVM fetches its
' WorkflowTiming steps, computes the wait before each step and stores the steps as
' AppointmentDetailsVM items on that appointment. The cancel command publishes a navigate-back
' event.
Imports System.Collections.ObjectModel  
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

Public Class AppointmentStatisticsVM
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private m_SelectedDate As Date?
    Private m_StartDate As Date?
    Private m_EndDate As Date?
    ''' <summary>
    ''' Stays False until Initialize has filled AppointmentStatistics, so a SelectedAppointment
    ''' assignment before then does not query workflow timings.
    ''' </summary>
    Private m_IsUserSelectedRow As Boolean = False
    Private m_AppointmentStatistics As ObservableCollection(Of AppointmentVM)
    Private m_SelectedLocalAgency As LocalAgencyStatisticsVM
    Private m_SelectedClinic As ClinicStatisticsVM
    Private m_SelectedAppointment As AppointmentVM


    ''' <summary>
    ''' Cache of all appointment types, loaded at the start of Initialize so GetAppointmentTypeName
    ''' can resolve each report row's type ID without further queries.
    ''' </summary>
    Private m_AppointmentTypes As List(Of Model.AppointmentType)


    ''' <summary>
    ''' The dates go through the property setters in the order single date, start, end. A non-null
    ''' start or end clears the single date, so if both kinds are passed the range wins, while a
    ''' null start and end leave a given single date in place. Clinic and agency are assigned before
    ''' Initialize, which reads their IDs.
    ''' </summary>
    Public Sub New(Selecteddate As Date?, Startdate As Date?, Enddate As Date?, Clinic As ClinicStatisticsVM, LAgency As LocalAgencyStatisticsVM)


        Me.SelectedDate = Selecteddate
        Me.StartDate = Startdate
        Me.EndDate = Enddate
        SelectedLocalAgency = LAgency
        SelectedClinic = Clinic

        Initialize()

    End Sub

    Public Property SelectedDate As Date?
        Get
            Return m_SelectedDate
        End Get
        Set(value As Date?)
            m_SelectedDate = value
            ' A single date and a range are exclusive: a given date clears both range ends,
            ' whereas setting Nothing leaves them unchanged.
            If value.HasValue Then
                m_StartDate = Nothing
                m_EndDate = Nothing
            End If
            ' All three names are raised because any one of these setters can change the other two
            ' fields.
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
    ''' Shows the single date if set, otherwise the range as From start To end in short date format,
    ''' and Nothing when neither is set.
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

    Public Property AppointmentStatistics As ObservableCollection(Of AppointmentVM)
        Get
            Return m_AppointmentStatistics
        End Get
        Set(value As ObservableCollection(Of AppointmentVM))
            m_AppointmentStatistics = value
            RaisePropertyChanged("AppointmentStatistics")
        End Set
    End Property

    ''' <summary>
    ''' The average texts come from the selected clinic's statistics; with no clinic they return an
    ''' empty string, or Nothing for the service time.
    ''' </summary>
    Public ReadOnly Property AverageTotalAppointmentTime As String
        Get
            If Not SelectedClinic Is Nothing Then
                Return SelectedClinic.AverageTotalAppointmentTime.ToString()
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property AverageTotalWaitTime As String
        Get
            If Not SelectedClinic Is Nothing Then
                Return SelectedClinic.AverageTotalWaitTime.ToString()
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property AverageTotalServiceTime As String
        Get
            If Not SelectedClinic Is Nothing Then
                Return SelectedClinic.AverageTotalServiceTime.ToString()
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
    ''' Setting the clinic or agency raises no PropertyChanged, so the names and averages derived
    ''' from them are not re-announced when these change.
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

    Public Property SelectedAppointment As AppointmentVM
        Get
            Return m_SelectedAppointment
        End Get
        Set(value As AppointmentVM)
            m_SelectedAppointment = value

            Dim WFT As New WorkflowTiming
            Dim WFTList As List(Of WorkflowTiming)

            If SelectedAppointment IsNot Nothing Then
                ' Details are cleared first so a selection with no timing rows, or one made before
                ' loading finishes, shows an empty list rather than earlier steps.
                SelectedAppointment.AppointmentDetails = Nothing

                If m_IsUserSelectedRow Then
                    WFTList = WFT.GetFamilyWorkFlowByAppointmentID(SelectedAppointment.AppointmentID)

                    ' Each step's wait is the gap since the previous step ended; the first step
                    ' waits from check-in. Example: check-in 09:00, step 0 runs 09:05 to 09:15,
                    ' step 1 starts 09:20, giving waits of 0:05 and 0:05.
                    If Not WFTList Is Nothing AndAlso WFTList.Count > 0 Then

                        WFTList(0).WaitTimeBetweenFunctions = WFTList(0).NavPageStartDateTime - SelectedAppointment.CheckInDateTime

                        For I = 1 To WFTList.Count() - 1
                            WFTList(I).WaitTimeBetweenFunctions = WFTList(I).NavPageStartDateTime - WFTList(I - 1).NavPageEndDateTime
                        Next

                        ' Assigning a new collection goes through the AppointmentDetails setter,
                        ' which notifies the bound view.
                        SelectedAppointment.AppointmentDetails = New ObservableCollection(Of AppointmentDetailsVM)(WFTList.Select(Function(_Item) New AppointmentDetailsVM(_Item)))

                    End If
                End If
            End If


            RaisePropertyChanged("SelectedAppointment")
        End Set
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' A new RelayCommand is created on each read of the property.
            Return New RelayCommand(AddressOf OnCancelAppointmentsCommand)
        End Get
    End Property

    Private Sub OnCancelAppointmentsCommand(param As Object)

        ' Any exception from publishing the navigate-back event is caught and discarded.
        Try
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Initialize()
        HelpLink = Help.Export_Appointments

        m_AppointmentTypes = WorkflowTiming.GetAllAppointmentTypes

        Dim WFT As New WorkflowTiming
        Dim WFRList As List(Of WorkFlowReport)

        ' The query receives the single date and the range together; after the constructor's
        ' setters, a given start or end has cleared the single date.
        WFRList = WFT.GetAppointmentsByClinicAgencyDate(SelectedDate, StartDate, EndDate, Me.SelectedLocalAgency.LocalAgencyID, Me.SelectedClinic.ClinicID)

        ' Each report row becomes an AppointmentVM carrying its resolved type name.
        Me.AppointmentStatistics = New ObservableCollection(Of AppointmentVM)(WFRList.Select(Function(_Item) New AppointmentVM(_Item, GetAppointmentTypeName(_Item.AppointmentTypeID))))

        m_IsUserSelectedRow = True

    End Sub

    ''' <summary>
    ''' Returns the Name of the first cached appointment type whose ID matches.
    ''' </summary>
    Private Function GetAppointmentTypeName(ID As Integer) As String

        Return m_AppointmentTypes.Where(Function(x) x.ID = ID).FirstOrDefault().Name

    End Function

End Class

''' <summary>
''' Read-only view of one WorkFlowReport row. The type name passed in is written onto the report
''' itself, and AppointmentDetails is filled by AppointmentStatisticsVM when the row is selected.
''' </summary>
Public Class AppointmentVM
    Inherits ViewModelBase

    Private m_WFR As WorkFlowReport
    Private m_AppointmentStatisticsDetails As ObservableCollection(Of AppointmentDetailsVM)

    Public Sub New(WFR As WorkFlowReport, AppointmentTypeName As String)
        m_WFR = WFR
        m_WFR.AppointmentTypeName = AppointmentTypeName
    End Sub

    Public ReadOnly Property AppointmentID As Integer
        Get
            Return m_WFR.AppointmentID
        End Get
    End Property

    Public ReadOnly Property AppointmentType As String
        Get
            Return m_WFR.AppointmentTypeName
        End Get
    End Property

    Public ReadOnly Property FamilyName As String
        Get
            Return m_WFR.FamilyName
        End Get
    End Property

    Public ReadOnly Property IndividualName As String
        Get
            Return m_WFR.IndividualName
        End Get
    End Property

    Public ReadOnly Property CheckInDateTime As Date
        Get
            Return m_WFR.CheckInDateTime
        End Get
    End Property

    Public ReadOnly Property StartTime As Date?
        Get
            Return m_WFR.StartTime
        End Get
    End Property

    Public ReadOnly Property CheckOutDateTime As Date?
        Get
            Return m_WFR.CheckOutDateTime
        End Get
    End Property

    Public ReadOnly Property TotalWaitTime As String
        Get
            ' TotalWaitTime is taken as seconds and converted to ticks. Hours come from truncated
            ' TotalHours, so lengths past a day keep counting; for example, 90061 seconds gives
            ' 25:01:01.
            Dim Ticks As Long = TimeSpan.TicksPerSecond * m_WFR.TotalWaitTime
            Dim Time As New TimeSpan(Ticks)
            Return Int(Time.TotalHours).ToString("00") & ":" & Time.Minutes.ToString("00") & ":" & Time.Seconds.ToString("00")
        End Get
    End Property

    Public ReadOnly Property TotalServiceTime As String
        Get
            ' Same seconds-to-hh:mm:ss formatting as TotalWaitTime.
            Dim Ticks As Long = TimeSpan.TicksPerSecond * m_WFR.TotalServiceTime
            Dim Time As New TimeSpan(Ticks)
            Return Int(Time.TotalHours).ToString("00") & ":" & Time.Minutes.ToString("00") & ":" & Time.Seconds.ToString("00")
        End Get
    End Property

    Public Property AppointmentDetails As ObservableCollection(Of AppointmentDetailsVM)
        Get
            Return m_AppointmentStatisticsDetails
        End Get
        Set(value As ObservableCollection(Of AppointmentDetailsVM))
            m_AppointmentStatisticsDetails = value
            RaisePropertyChanged("AppointmentDetails")
        End Set
    End Property

End Class

''' <summary>
''' Display wrapper for one WorkflowTiming step; WaitTimeBetweenFunctions is read from the timing
''' object, where the selection setter has already stored it.
''' </summary>
Public Class AppointmentDetailsVM

    Private m_WFT As WorkflowTiming

    Public Sub New(WFT As WorkflowTiming)
        m_WFT = WFT
    End Sub

    Public ReadOnly Property FunctionName As String
        Get
            Return m_WFT.NavPageName
        End Get
    End Property

    Public ReadOnly Property NavPageStartDateTime As Date
        Get
            Return m_WFT.NavPageStartDateTime
        End Get
    End Property

    Public ReadOnly Property NavPageEndDateTime As Date
        Get
            Return m_WFT.NavPageEndDateTime
        End Get
    End Property

    Public ReadOnly Property ServiceTime As TimeSpan
        Get
            ' The step's own span, end minus start; the wait before it is kept separately.
            Return NavPageEndDateTime - NavPageStartDateTime

        End Get
    End Property

    Public ReadOnly Property FunctionExecutionCount As Integer
        Get
            Return m_WFT.FunctionExecutionCount
        End Get
    End Property

    Public ReadOnly Property WaitTimeBetweenFunctions As TimeSpan
        Get
            Return m_WFT.WaitTimeBetweenFunctions

        End Get
    End Property

    Public ReadOnly Property WICStaffName As String
        Get
            Return m_WFT.FunctionExecutedByAppUser
        End Get
    End Property

End Class
