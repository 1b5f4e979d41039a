''' <summary>
''' Schedules, reschedules and cancels the appointments selected on the clinic master calendar,
''' reporting the outcome and the popups it needs through events.
''' </summary>
Public Class ManageAppointments
    Inherits ViewModelBase

    ''' <summary>
    ''' This is raised with Scheduled and the earliest booked date after quick scheduling. After the
    ''' cancel popup saves, it is raised with Cancelled and Nothing. The date lets the calendar move
    ''' to where the bookings landed.
    ''' </summary>
    Public Event AppointmentsScheduledOrCancelled(ByVal Outcome As ManageAppointmentsOutcome, ByVal DesiredSelectedDate As DateTime?)
    Public Event RefreshingCalenderDataAfterCancel()
    ''' <summary>
    ''' This and the other show/hide events are relayed unchanged from the availability search. The
    ''' exception is ShowOrHideCancelFutureAppointments, which this class raises itself with its own
    ''' calling type.
    ''' </summary>
    Public Event ShowOrHideManageDuplicateAppointments(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideCancelFutureAppointments(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideManagePendingListAppointmentsConfirmation(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideAddAssetsToAppointment(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowFamilySearch(ByVal Value As Object)
    Public Event ShowNewFamily(ByVal Value As Object)
    Public Event FamilySelected(ByVal Family As Model.Family)

    ''' <summary>
    ''' This is passed as the calling type when this class opens a rescheduling search and when it
    ''' shows or hides the cancel popup. Listeners can use it to tell these requests apart.
    ''' </summary>
    Private Const CallingTypeName As String = "ManageAppointments"

    Private m_ClinicMasterCalendar As ClinicMasterCalendarVM
    ''' <summary>
    ''' This is a list copied at construction, so later changes to the calendar's selection are not
    ''' seen here.
    ''' </summary>
    Private m_SelectedEvents As List(Of ICalendarEvent)
    Private m_AvailabilitySearch As AppointmentAvailabilitySearch
    Private m_CancelFutureAppointmentsVM As CancelFutureAppointments

    ''' <summary>
    ''' Built on the events selected on the calendar: booked appointments (to reschedule or cancel)
    ''' or free time slots (to schedule into). For free time slots the availability search opens at
    ''' once, with the calendar's family when one is selected.
    ''' </summary>
    Public Sub New(ByVal ClinicMasterCalendar As ClinicMasterCalendarVM, ByVal SelectedEvents As IEnumerable(Of ICalendarEvent))
        m_ClinicMasterCalendar = ClinicMasterCalendar
        ' Nothing becomes an empty list, so the queries below never see Nothing. With no events,
        ' the branch below still opens a search.
        m_SelectedEvents = If(SelectedEvents Is Nothing, New List(Of ICalendarEvent), SelectedEvents.ToList())
        ' The message box is shared with the calendar, and the AvailabilitySearch setter passes it
        ' on to every search assigned.
        MessageBoxVM = ClinicMasterCalendar.MessageBoxVM

        ' A search opens here only when no selected event is a booked appointment. If any
        ' appointment is selected, no search exists until the reschedule command builds one.
        If Not m_SelectedEvents.OfType(Of CalendarAppointment)().Any() Then
            If ClinicMasterCalendar.SelectedFamily IsNot Nothing Then
                ' With a family chosen, the search is seeded with new appointments built from the
                ' selected slots and with the calendar's current search criteria.
                AvailabilitySearch = New AppointmentAvailabilitySearch(ClinicMasterCalendar.SelectedFamily, AppointmentsForSelectedTimeSlots(), ClinicMasterCalendar.ResultSet.SearchCriteriaResult)
            Else
                AvailabilitySearch = New AppointmentAvailabilitySearch(ClinicMasterCalendar)
            End If
        End If
    End Sub

    ''' <summary>The availability search (and its quick scheduling) the appointments are booked through.</summary>
    Public Property AvailabilitySearch As AppointmentAvailabilitySearch
        Get
            Return m_AvailabilitySearch
        End Get
        Set(value As AppointmentAvailabilitySearch)
            ' The old search's handlers are removed before it is replaced, so events from a
            ' discarded search are no longer relayed from here.
            If m_AvailabilitySearch IsNot Nothing Then UnhookAvailabilitySearch(m_AvailabilitySearch)
            m_AvailabilitySearch = value
            If m_AvailabilitySearch IsNot Nothing Then
                ' The message box is assigned before the handlers are hooked, so anything the
                ' search reports goes to the calendar's message box.
                m_AvailabilitySearch.MessageBoxVM = MessageBoxVM
                HookAvailabilitySearch(m_AvailabilitySearch)
            End If
            RaisePropertyChanged("AvailabilitySearch")
        End Set
    End Property

    ''' <summary>The popup that cancels the selected appointments (and the family's later ones).</summary>
    Public Property CancelFutureAppointmentsVM As CancelFutureAppointments
        Get
            Return m_CancelFutureAppointmentsVM
        End Get
        Set(value As CancelFutureAppointments)
            m_CancelFutureAppointmentsVM = value
            RaisePropertyChanged("CancelFutureAppointmentsVM")
        End Set
    End Property

    ''' <summary>The selected booked appointments, as saved.</summary>
    Private Function SelectedAppointments() As List(Of Model.Appointment)
        ' Free slots and unsaved events (ID 0 or below) are skipped. Each remaining appointment is
        ' reloaded by ID, and IDs that load nothing are dropped. Every call queries again, so
        ' callers get the saved state at that moment.
        Return (From _E In m_SelectedEvents.OfType(Of CalendarAppointment)()
                Where _E.ID > 0
                Let _A = Model.AppointmentModule.GetAppointmentByID(_E.ID)
                Where _A IsNot Nothing
                Select _A).ToList()
    End Function

    ''' <summary>New appointments for the selected free time slots: the slot's times and appointment type at the calendar's clinic.</summary>
    Private Function AppointmentsForSelectedTimeSlots() As List(Of Model.Appointment)
        ' Every selected event becomes a new appointment, free slot or not. Only the constructor
        ' calls this, when no booked appointment is selected. A slot from 9:00 to 9:30 gives that
        ' date, start 9:00 and end 9:30. A slot with no subtype gets appointment type 0.
        Return (From _E In m_SelectedEvents
                Select New Model.Appointment With {
                    .ClinicID = m_ClinicMasterCalendar.ActiveContextClinic.ID,
                    .ScheduledDate = _E.StartTime.Date,
                    .ScheduledStartTime = _E.StartTime.TimeOfDay,
                    .ScheduledEndTime = _E.EndTime.TimeOfDay,
                    .AppointmentTypeID = If(_E.EventSubType Is Nothing, 0, _E.EventSubType.ID)}).ToList()
    End Function

    ''' <summary>
    ''' Opens the availability search for rescheduling the selected appointments, for their family,
    ''' and searches at once.
    ''' </summary>
    Public Sub ProcessRescheduleAppointment(ByVal Param As Object)
        Dim appointments As List(Of Model.Appointment) = SelectedAppointments()
        If appointments.Count = 0 Then Return
        ' The family comes from the first appointment only, so a selection spanning several
        ' families is searched under that one.
        Dim family As Model.Family = Model.Family.GetFamily(appointments.First().FamilyID)
        ' Assigning through the property unhooks any earlier search and hooks this one before the
        ' search starts.
        AvailabilitySearch = New AppointmentAvailabilitySearch(family, appointments, CallingTypeName)
        AvailabilitySearch.DoQuickAppointmentSchedulingSearch()
    End Sub

    Public ReadOnly Property RescheduleAppointmentsCommand As ICommand
        Get
            ' A new command is built on every read. It is enabled when at least one selected
            ' booked appointment can be modified, while the method itself acts on all selected
            ' saved appointments.
            Return New RelayCommand(AddressOf ProcessRescheduleAppointment, Function(x) m_SelectedEvents.OfType(Of CalendarAppointment)().Any(Function(_E) _E.CanModifyEvent))
        End Get
    End Property

    Public ReadOnly Property CancelAppointmentsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelAppointments, Function(x) m_SelectedEvents.OfType(Of CalendarAppointment)().Any(Function(_E) _E.CanModifyEvent))
        End Get
    End Property

    ''' <summary>Opens the cancel popup on the selected appointments, from the first one's date.</summary>
    Private Sub OnCancelAppointments(ByVal Param As Object)
        Dim appointments As List(Of Model.Appointment) = SelectedAppointments()
        If appointments.Count = 0 Then Return
        ' The popup starts from the earliest scheduled date among the selected appointments. For
        ' appointments on the 5th and the 3rd, it starts on the 3rd.
        CancelFutureAppointmentsVM = New CancelFutureAppointments(appointments, appointments.Min(Function(_A) _A.ScheduledDate))
        ' The popup reports a save or a cancel through these two handlers, which close it and pass
        ' the outcome on.
        AddHandler CancelFutureAppointmentsVM.OnCancelFutureAppointmentSave, AddressOf OnCancelFutureAppointmentSave
        AddHandler CancelFutureAppointmentsVM.OnCancelFutureAppointmentCancel, AddressOf OnCancelFutureAppointmentCancel
        ' The popup's own flag is set before the event is raised, so the view shown by the event
        ' finds it already open.
        CancelFutureAppointmentsVM.CancelAppointmentShowPopup = True
        RaiseEvent ShowOrHideCancelFutureAppointments(CallingTypeName, True)
    End Sub

    Private Sub OnCancelFutureAppointmentSave()
        RaiseEvent ShowOrHideCancelFutureAppointments(CallingTypeName, False)
        ' After a save, the calendar is told to refresh before the Cancelled outcome is raised,
        ' and no date is given for it to move to.
        RaiseEvent RefreshingCalenderDataAfterCancel()
        RaiseEvent AppointmentsScheduledOrCancelled(ManageAppointmentsOutcome.Cancelled, Nothing)
    End Sub

    Private Sub OnCancelFutureAppointmentCancel()
        RaiseEvent ShowOrHideCancelFutureAppointments(CallingTypeName, False)
    End Sub

    ''' <summary>
    ''' This and UnhookAvailabilitySearch must list the same events and handlers. An event added
    ''' here but not removed there stays attached after the search is replaced.
    ''' </summary>
    Private Sub HookAvailabilitySearch(Search As AppointmentAvailabilitySearch)
        AddHandler Search.FamilySelected, AddressOf OnFamilySelected
        AddHandler Search.ShowFamilySearch, AddressOf OnShowFamilySearch
        AddHandler Search.ShowNewFamily, AddressOf OnShowNewFamily
        AddHandler Search.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideManageDuplicateAppointments
        AddHandler Search.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation
        AddHandler Search.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment
        AddHandler Search.QuickAppointmentSchedulingCompleted, AddressOf OnQuickAppointmentSchedulingCompleted
    End Sub

    Private Sub UnhookAvailabilitySearch(Search As AppointmentAvailabilitySearch)
        RemoveHandler Search.FamilySelected, AddressOf OnFamilySelected
        RemoveHandler Search.ShowFamilySearch, AddressOf OnShowFamilySearch
        RemoveHandler Search.ShowNewFamily, AddressOf OnShowNewFamily
        RemoveHandler Search.ShowOrHideManageDuplicateAppointments, AddressOf OnShowOrHideManageDuplicateAppointments
        RemoveHandler Search.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnShowOrHideManagePendingListAppointmentsConfirmation
        RemoveHandler Search.ShowOrHideAddAssetsToAppointment, AddressOf OnShowOrHideAddAssetsToAppointment
        RemoveHandler Search.QuickAppointmentSchedulingCompleted, AddressOf OnQuickAppointmentSchedulingCompleted
    End Sub

    Private Sub OnFamilySelected(Family As Model.Family)
        RaiseEvent FamilySelected(Family)
    End Sub

    Private Sub OnShowFamilySearch(Value As Object)
        RaiseEvent ShowFamilySearch(Value)
    End Sub

    Private Sub OnShowNewFamily(Value As Object)
        RaiseEvent ShowNewFamily(Value)
    End Sub

    Private Sub OnShowOrHideManageDuplicateAppointments(CallingType As String, ShowOrHideOption As Boolean)
        RaiseEvent ShowOrHideManageDuplicateAppointments(CallingType, ShowOrHideOption)
    End Sub

    Private Sub OnShowOrHideManagePendingListAppointmentsConfirmation(CallingType As String, ShowOrHideOption As Boolean)
        RaiseEvent ShowOrHideManagePendingListAppointmentsConfirmation(CallingType, ShowOrHideOption)
    End Sub

    Private Sub OnShowOrHideAddAssetsToAppointment(CallingType As String, ShowOrHideOption As Boolean)
        RaiseEvent ShowOrHideAddAssetsToAppointment(CallingType, ShowOrHideOption)
    End Sub

    ''' <summary>Booked appointments close the screen; the calendar moves to the first booked date.</summary>
    Private Sub OnQuickAppointmentSchedulingCompleted(BookedAppointments As List(Of Model.Appointment))
        Dim firstDate As DateTime? = Nothing
        ' A Nothing or empty list still raises Scheduled, with no date. Bookings on the 7th and
        ' the 3rd give the 3rd.
        If BookedAppointments IsNot Nothing AndAlso BookedAppointments.Count > 0 Then firstDate = BookedAppointments.Min(Function(_A) _A.ScheduledDate)
        RaiseEvent AppointmentsScheduledOrCancelled(ManageAppointmentsOutcome.Scheduled, firstDate)
    End Sub

    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' The search's errors are appended after this class's own, so the view sees both. With
            ' no search, only this class's errors are returned.
            If m_AvailabilitySearch Is Nothing Then Return MyBase.ValidationErrors
            Return MyBase.ValidationErrors.Concat(m_AvailabilitySearch.ValidationErrors)
        End Get
    End Property
End Class
