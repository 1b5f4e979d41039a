' Drives a staff event master calendar: it loads a task context (default or scheduled staff
' events), runs searches over one month at a time, and chooses which date to select once each
' search completes. The search panel's search click feeds OnSearchCriteriaChanged, which switches
' context and view mode and then searches. Previous, Next and month changes all rebuild the month
' range in OnMonthChanged and then search again. When a search completes, UpdateSelectedDate picks
' a date, using m_DesiredSelectedDate if it was set beforehand. Scheduling, editing and cancelling
' staff events go through a StaffEventDetails pane or a confirmation box, and each of these
' refreshes the calendar when it finishes.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model


Public Class StaffEventMasterCalendarVM
    Inherits CalendarViewModelBase(Of StaffEventCalendarTaskContext)


#Region "Variables"
    ''' <summary>
    ''' Shared by every instance of this view model and exposed read-only through
    ''' CalendarSearchCriteria.
    ''' </summary>
    Private Shared m_CalendarSearchCriteria As MasterCalendarSearchCriteria
    Private m_StaffEventDetailsVisible As Boolean
    Private m_StaffEventDetails As StaffEventDetails
    Private m_StaffEventSearchPanel As StaffEventSearch
    ''' <summary>
    ''' Holds the last combined list built by ValidationErrors. ReInitialize resets it to Nothing.
    ''' </summary>
    Private m_Errors As IEnumerable(Of Tuple(Of String, MessageType))

#End Region

#Region "Properties"

    Public Shared ReadOnly Property CalendarSearchCriteria As MasterCalendarSearchCriteria
        Get
            Return m_CalendarSearchCriteria
        End Get
    End Property

    ''' <summary>
    ''' Creates the panel lazily on first read and subscribes to its search click only then, so the
    ''' handler is attached once per panel instance.
    ''' </summary>
    Public ReadOnly Property StaffEventSearchPanel As StaffEventSearch
        Get
            If m_StaffEventSearchPanel Is Nothing Then
                m_StaffEventSearchPanel = New StaffEventSearch
                AddHandler m_StaffEventSearchPanel.SearchClickedForStaffEventMasterCalendar, AddressOf OnSearchCriteriaChanged
            End If
            Return m_StaffEventSearchPanel
        End Get
    End Property

    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            ' Checks the backing field instead of the property, so reading the errors never
            ' creates the search panel. The panel's errors are added only after something has
            ' created it.
            m_Errors = MyBase.ValidationErrors
            If (m_StaffEventSearchPanel IsNot Nothing) Then
                m_Errors = m_Errors.Concat(StaffEventSearchPanel.ValidationErrors)
            End If
            Return m_Errors
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()
        ' A calendar built with no context starts on the default staff events context.
        MyBase.New(StaffEventCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.StateAndLocalAgencyDefaultStaffEventsTaskContext))

        Initialize(ActiveTaskContext)

    End Sub


    Public Sub New(ByVal _CalendarTaskContext As StaffEventCalendarTaskContext)
        MyBase.New(_CalendarTaskContext)

        Initialize(ActiveTaskContext)

    End Sub
    Private Sub Initialize(ByVal _CaledarTaskContext As StaffEventCalendarTaskContext)

        MessageBoxVM = New MessageBoxVM
        ListenforErrorChanges = True


        ' Runs the first search at construction, so the calendar shows data without any user
        ' action.
        OnSearch(SearchCriteria)
    End Sub

#End Region

#Region "Methods"

    Private Sub RefreshActiveContextCalendarData()
        OnSearch(ActiveTaskContext.SearchCriteria)
    End Sub

    ''' <summary>
    ''' Handles a search click from the search panel. It picks the task context that matches
    ''' SearchType, applies the criteria to that context, and searches.
    ''' </summary>
    Private Sub OnSearchCriteriaChanged(ByVal Criteria As MasterCalendarSearchCriteria, _
                                        ByVal SearchType As StaffEventMasterCalendarSearchType)

        ' Captured before the context switch and reassigned afterwards. The default search
        ' therefore keeps the user's current view mode, while a scheduled search overrides it with
        ' DataGrid.
        Dim _CalendarViewMode As CalendarViewMode = ViewMode

        IsSearchPanelExpanded = False

        'search and set view mode appropriately
        CType(SearchEngine, StaffEventCalendarSearchEngine).CalendarSearchType = SearchType

        Select Case SearchType
            Case StaffEventMasterCalendarSearchType.DefaultStaffEventSearch
                '' 获取默认事件上下文 ，载入新的返回对象

                LoadActiveContext(StaffEventCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.StateAndLocalAgencyDefaultStaffEventsTaskContext))
            Case StaffEventMasterCalendarSearchType.ScheduledStaffEventSearch
                LoadActiveContext(StaffEventCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.StateAndLocalAgencyScheduledStaffEventsTaskContext))
                _CalendarViewMode = CalendarViewMode.DataGrid
                SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowStaffEventSearchPanel
        End Select
        ActiveTaskContext.SearchCriteria = Criteria
        ViewMode = _CalendarViewMode
        OnSearch(SearchCriteria)
    End Sub

    ''' <summary>
    ''' Every search path comes through here. The parameter is stored in SearchCriteria before the
    ''' base search runs, so OnMonthChanged and UpdateSelectedDate see the range of the most recent
    ''' search. A parameter that is not a MasterCalendarSearchCriteria fails the cast.
    ''' </summary>
    Protected Overrides Sub OnSearch(ByVal Param As Object)
        SearchCriteria = CType(Param, MasterCalendarSearchCriteria)
        MyBase.OnSearch(SearchCriteria)
    End Sub

    Private Sub RefreshCalendarData()
        Dim _CalendarViewMode As CalendarViewMode = ViewMode
        If (ViewMode = CalendarViewMode.Day) Then
            ' In Day view the current selection is remembered so that UpdateSelectedDate can
            ' reselect it after the search, provided it falls inside the new range.
            m_DesiredSelectedDate = SelectedDate
        End If
        ViewMode = _CalendarViewMode
        OnSearch(ActiveTaskContext.SearchCriteria)
    End Sub

    Protected Overrides Sub OnPrevious(ByVal Value As Object)
        ' With no selected date, navigation starts from the server's current time.
        Dim _StartDate As DateTime = TormevoServerDateAndTime.ServerTime
        If (SelectedDate.HasValue) Then
            _StartDate = SelectedDate.Value
        End If

        Select Case ViewMode
            Case CalendarViewMode.Day
                Dim _Summary As SummaryDaySummary = FilteredResult
                'Set the new start date to get a start date less than the current date and last non-blocked
                'day so that user can flip to previous month and previous month is not blocked

                Dim _PreviousDay As ICalendarSummary

                ' Finds the latest loaded day before the start date that is not blocked. Blocked
                ' days are skipped, so the previous action lands only on a selectable day.
                _PreviousDay = _Summary.OrderByDescending(Function(_D) _D.Date).Where(Function(_D) _D.Date < _StartDate AndAlso _D.IsBlockedDay = False).FirstOrDefault()
                If (_PreviousDay IsNot Nothing) Then
                    SelectedDate = (_PreviousDay.Date)
                Else
                    ' No earlier selectable day is loaded, so the date moves to the last day of
                    ' the previous month. Going back from the 1st gives the day before that 1st.
                    ' OnMonthChanged stores this date as the desired selection and loads that
                    ' month.
                    _StartDate = New Date(_StartDate.Year, _StartDate.Month, 1)
                    _StartDate = DateAdd(DateInterval.Day, -1, _StartDate)

                    OnMonthChanged(_StartDate)
                End If
            Case CalendarViewMode.Week
                'If week view, change the start date to a week from the initial start date
                _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                ' OnMonthChanged loads the whole month that contains the date seven days back, and
                ' that date becomes the desired selection.
                OnMonthChanged(_StartDate)
            Case CalendarViewMode.Month
                'If month view, set the date to the first of the previous month and change the months
                '得到同一天的上一月 ，通过方法 转换为 1号
                _StartDate = DateAdd(DateInterval.Month, -1, _StartDate)
                _StartDate = New Date(_StartDate.Year, _StartDate.Month, 1)


                OnMonthChanged(_StartDate)
        End Select

    End Sub


    Protected Overrides Sub OnNext(ByVal Value As Object)
        Dim _StartDate As DateTime = TormevoServerDateAndTime.ServerTime
        If (SelectedDate.HasValue) Then
            _StartDate = SelectedDate.Value
        End If


        'Select the appropriate start date based on monthly view or weekly view
        Select Case ViewMode
            Case CalendarViewMode.Day
                ' Walks the loaded days in ascending order and selects the first one after the
                ' start date that is not blocked.
                For Each _CS In FilteredResult.OrderBy(Function(_D) _D.Date)
                    With _CS

                        If ((.Date > _StartDate) AndAlso _
                                    (.IsBlockedDay = False)) Then
                            SelectedDate = .Date
                            Exit For
                        End If

                    End With
                Next

                ' If the loop found no later selectable day, the selection still equals the start
                ' date. The calendar then moves to the 1st of the next month: last day of the
                ' month plus one day.
                If (SelectedDate = _StartDate) Then
                    _StartDate = _StartDate.GetLastDayOfMonth()
                    _StartDate = DateAdd(DateInterval.Day, 1, _StartDate)
                    OnMonthChanged(_StartDate)
                End If
            Case CalendarViewMode.Week
                'If week view, set the start date to a week from the initial start date
                _StartDate = DateAdd(DateInterval.Day, 7, _StartDate)
                ' Seven days ahead can fall in the next month. OnMonthChanged loads whichever
                ' month contains the new date.
                OnMonthChanged(_StartDate)
            Case CalendarViewMode.Month
                'If month view, change the start date to the first of next month
                _StartDate = DateAdd(DateInterval.Month, 1, _StartDate)
                _StartDate = New Date(_StartDate.Year, _StartDate.Month, 1)

                ' The loop runs over the results that are already loaded, before the next month is
                ' searched. OnMonthChanged then makes the 1st of that month the desired selection.
                For Each _CS In FilteredResult.OrderBy(Function(_D) _D.Date)
                    With _CS
                        If ((.Date > _StartDate) AndAlso _
                            (.IsBlockedDay = False)) Then
                            SelectedDate = .Date
                            Exit For
                        End If
                    End With
                Next

                OnMonthChanged(_StartDate)
        End Select


    End Sub

    ''' <summary>
    ''' Rebuilds the search range as one full calendar month and searches it. A DateTime parameter
    ''' picks the month and becomes the desired selection. Any other parameter keeps CurrentYear and
    ''' CurrentMonth and leaves the desired date untouched.
    ''' </summary>
    Protected Overrides Sub OnMonthChanged(ByVal Param As Object)

        Dim _Year As Integer
        Dim _Month As Integer

        If ((Param IsNot Nothing) AndAlso (TypeOf Param Is DateTime)) Then
            Dim _Date As Date = CType(Param, Date)

            m_DesiredSelectedDate = _Date
            _Year = _Date.Year
            _Month = _Date.Month

        Else
            _Year = CurrentYear.Value
            _Month = CurrentMonth.Value
        End If

        'If a date is selected from the Master Calendar grid the search criteria changes to that date
        SearchCriteria.StartDate = New DateTime(_Year, _Month, 1)
        ' DaysInMonth gives the correct last day. For example, February in a leap year ends on the
        ' 29th.
        SearchCriteria.EndDate = New DateTime(_Year, _Month, DateTime.DaysInMonth(_Year, _Month))

        ' The active context gets the same criteria, so a later refresh, or a save and restore of
        ' the context range, uses this month.
        ActiveTaskContext.SearchCriteria = SearchCriteria

        OnSearch(ActiveTaskContext.SearchCriteria)
    End Sub

    Protected Overrides Sub OnRefresh(ByVal Value As Object)

        OnSearch(ActiveTaskContext.SearchCriteria)

    End Sub

    Protected Overrides Sub OnSearchCompleted(ByVal Param As Object)
        ' Selection is decided only after results arrive, because UpdateSelectedDate inspects
        ' FilteredResult.
        UpdateSelectedDate()
    End Sub

    ''' <summary>
    ''' Chooses a date to select, in this order: the desired date if it lies in the searched range;
    ''' then, for a scheduled search, the first day that has scheduled events; then today, if today
    ''' is inside the range; then the range's start date. If none of these applies, the current
    ''' selection stays as it is.
    ''' </summary>
    Private Sub UpdateSelectedDate()
        Dim _SelectedDate As DateTime?
        Dim SearchType As StaffEventMasterCalendarSearchType = CType(SearchEngine, StaffEventCalendarSearchEngine).CalendarSearchType
        Dim _ResourceDay As IResourceDay = Nothing

        ' Both ends of the range are inclusive here. The desired date is not cleared, so it
        ' applies again on later searches while it stays in range.
        If ((m_DesiredSelectedDate IsNot Nothing) AndAlso _
            (SearchCriteria.StartDate <= m_DesiredSelectedDate.Value) AndAlso _
            ((SearchCriteria.EndDate >= m_DesiredSelectedDate.Value))) Then

            If SearchType = StaffEventMasterCalendarSearchType.ScheduledStaffEventSearch Then
                ' A matching day in the scheduled results has the same date as the desired one, so
                ' either branch below selects the desired date.
                _ResourceDay = FilteredResult.ResourceDaysWithAllChildren.FirstOrDefault(Function(_RD) _RD.Date = m_DesiredSelectedDate.Value AndAlso _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0)
            End If

            If _ResourceDay IsNot Nothing Then
                _SelectedDate = _ResourceDay.Date
            Else
                _SelectedDate = m_DesiredSelectedDate
            End If

        Else

            ' With no results there are no days to inspect, and only the date rules below apply.
            If FilteredResult IsNot Nothing Then

                If SearchType = StaffEventMasterCalendarSearchType.ScheduledStaffEventSearch Then
                    _ResourceDay = FilteredResult.ResourceDaysWithAllChildren.FirstOrDefault(Function(_RD) _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0)
                End If

                If _ResourceDay IsNot Nothing Then
                    _SelectedDate = _ResourceDay.Date
                Else
                    ' Today is chosen when start is on or before today and end is strictly after
                    ' today. The ElseIf chooses the start date when the range lies wholly before
                    ' or wholly after today, or when it began before today and ends on today. For
                    ' example, a month range entirely in the past selects its 1st. A range that
                    ' both starts and ends on today matches neither branch.
                    If DateTime.Compare(SearchCriteria.StartDate, TormevoDate.Today.Date) <= 0 AndAlso DateTime.Compare(SearchCriteria.EndDate, TormevoDate.Today.Date) > 0 Then
                        _SelectedDate = TormevoDate.Today.Date
                    ElseIf Not ((SearchCriteria.StartDate >= TormevoDate.Today.Date OrElse _
                            SearchCriteria.EndDate >= TormevoDate.Today.Date) AndAlso _
                           (SearchCriteria.StartDate <= TormevoDate.Today.Date OrElse _
                           SearchCriteria.EndDate <= TormevoDate.Today.Date)) OrElse _
                           (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso _
                           SearchCriteria.EndDate >= TormevoDate.Today.Date) Then
                        _SelectedDate = SearchCriteria.StartDate
                    End If
                End If

            Else
                ' Same date rules as above, applied when no results are loaded.
                If DateTime.Compare(SearchCriteria.StartDate, TormevoDate.Today.Date) <= 0 AndAlso DateTime.Compare(SearchCriteria.EndDate, TormevoDate.Today.Date) > 0 Then
                    _SelectedDate = TormevoDate.Today.Date
                ElseIf Not ((SearchCriteria.StartDate >= TormevoDate.Today.Date OrElse _
                        SearchCriteria.EndDate >= TormevoDate.Today.Date) AndAlso _
                       (SearchCriteria.StartDate <= TormevoDate.Today.Date OrElse _
                       SearchCriteria.EndDate <= TormevoDate.Today.Date)) OrElse _
                       (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso _
                       SearchCriteria.EndDate >= TormevoDate.Today.Date) Then
                    _SelectedDate = SearchCriteria.StartDate
                End If
            End If

        End If

        ' The current month and year follow the chosen date, so the month shown matches the
        ' selection.
        If (_SelectedDate IsNot Nothing) Then
            SelectedDate = _SelectedDate
            CurrentMonth = _SelectedDate.Value.Month
            CurrentYear = _SelectedDate.Value.Year
        End If
    End Sub
#End Region

#Region "Calendar Search Panel"
    Private m_IsSearchPanelVisible As Boolean

    Public Property IsSearchPanelVisible As Boolean
        Get
            Return m_IsSearchPanelVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchPanelVisible = value
            RaisePropertyChanged("IsSearchPanelVisible")
        End Set
    End Property

    Private m_IsSearchPanelExpanded As Boolean

    Public Property IsSearchPanelExpanded As Boolean
        Get
            Return m_IsSearchPanelExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchPanelExpanded = value
            RaisePropertyChanged("IsSearchPanelExpanded")
        End Set
    End Property

    Public ReadOnly Property HideSearchPanelCommand As ICommand
        Get
            ' Each read returns a new RelayCommand bound to OnHideSearchPanel.
            Return New RelayCommand(AddressOf OnHideSearchPanel)
        End Get
    End Property

    Private Sub OnHideSearchPanel(ByVal Value As Object)
        ' Hiding clears the panel view mode as well as the visibility and expansion flags, so
        ' reopening it needs OnStaffEventSearchMakeVisible.
        SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowNone
        IsSearchPanelVisible = False
        IsSearchPanelExpanded = False
    End Sub
#End Region

#Region "Event Create/Update"
    Public Property StaffEventDetails() As StaffEventDetails
        Get
            Return m_StaffEventDetails
        End Get
        Set(ByVal value As StaffEventDetails)
            m_StaffEventDetails = value
            RaisePropertyChanged("StaffEventDetails")
        End Set
    End Property

    ''' <summary>
    ''' Called by the details pane when it finishes. Both outcomes clear the selected available
    ''' events and close the pane, but they refresh in different ways.
    ''' </summary>
    Private Sub OnStaffEventsScheduled(ByVal Outcome As ManageAppointmentsOutcome, _
                                       ByVal DesiredSelectedDate As DateTime?)
        'Set selected date
        If (DesiredSelectedDate IsNot Nothing) Then
            ' A desired date is set only when the pane supplies one. Otherwise any earlier desired
            ' date stays in effect.
            m_DesiredSelectedDate = DesiredSelectedDate
        End If

        Select Case Outcome
            Case ManageAppointmentsOutcome.Scheduled
                SelectedAvailableEvents.Clear()
                ' After scheduling, the default context is reloaded while the user's range, view
                ' and selection are kept.
                UpdateActiveTaskContextBasedOnShowDataOptions()
                StaffEventDetailsVisible = False
            Case ManageAppointmentsOutcome.Cancelled
                SelectedAvailableEvents.Clear()
                ClearAllValidationErrors()
                ' After cancelling, the current context is searched again with its existing
                ' criteria, and any validation errors are cleared first.
                RefreshActiveContextCalendarData()
                StaffEventDetailsVisible = False
        End Select

    End Sub

    ''' <summary>
    ''' Ensures that the context is defaulted to the default staff events when a new staff event is scheduled
    ''' </summary>
    Private Sub UpdateActiveTaskContextBasedOnShowDataOptions()
        'Get the current view mode
        Dim _ViewMode As CalendarViewMode = ViewMode

        'Get the current search panel view mode
        Dim _SearchPanelViewMode As CalendarOptions.SearchPanelViewModes = SearchPanelViewMode

        'Get the currently selected date
        Dim _SelectedDate As DateTime? = SelectedDate

        'Get the current context search start and end dates
        Dim _StartDate As Date = ActiveTaskContext.SearchCriteria.StartDate
        Dim _EndDate As Date = ActiveTaskContext.SearchCriteria.EndDate

        'Load the active context
        LoadActiveContext(StaffEventCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.StateAndLocalAgencyDefaultStaffEventsTaskContext))

        ' Storing the date as the desired selection means UpdateSelectedDate reselects it after
        ' the search below, provided it lies within the restored range.
        m_DesiredSelectedDate = _SelectedDate 'Restore the selected date
        ActiveTaskContext.SearchCriteria.StartDate = _StartDate 'Restore the search start date
        ActiveTaskContext.SearchCriteria.EndDate = _EndDate 'Restore the search end date
        ViewMode = _ViewMode 'Restore the view mode
        SearchPanelViewMode = _SearchPanelViewMode 'Restore the search panel view mode

        OnSearch(ActiveTaskContext.SearchCriteria)

    End Sub

#End Region

#Region "Re-Initialization"
    Protected Overrides Sub OnHome(ByVal Value As Object)

        ' Home always returns to the default staff events context before the full reset.
        LoadActiveContext(StaffEventCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.StateAndLocalAgencyDefaultStaffEventsTaskContext))

        'Reinitialize
        ReInitialize()

    End Sub

    ''' <summary>
    ''' The base reset runs first, and local state is cleared afterwards. The local backing fields
    ''' are written directly, without their setters' notifications, and a single
    ''' RaisePropertyChanged call follows. The search then runs with the current SearchCriteria.
    ''' </summary>
    Protected Overrides Sub ReInitialize()
        'Reinitialize properties and commands of the base class
        MyBase.ReInitialize()

        Dim _TaskContext As StaffEventCalendarTaskContext = ActiveTaskContext

        MessageBoxVM = New MessageBoxVM
        FirstDayOfWeek = DayOfWeek.Monday

        'Reinitialize properties and local variables of this class
        m_SearchPanelTitle = "Search"
        m_Errors = Nothing
        m_IsSearchPanelVisible = False
        m_IsSearchPanelExpanded = False
        m_StaffEventDetailsVisible = False
        m_StaffEventDetails = Nothing

        RaisePropertyChanged()

        OnSearch(SearchCriteria)

    End Sub
#End Region


#Region "Open Staff Event Search"
    Public ReadOnly Property StaffEventSearchMakeVisibleCommand As ICommand
        Get
            ' Each read creates a new command that opens the staff event search panel.
            Return New RelayCommand(AddressOf OnStaffEventSearchMakeVisible)
        End Get
    End Property
#End Region

#Region "Open Calendar Event Details"
    Public ReadOnly Property CalendarEventViewDetailsCommand As ICommand
        Get
            ' The command parameter must be a Meeting for anything to open, as
            ' OpenCalendarEventDetails checks.
            Return New RelayCommand(AddressOf OpenCalendarEventDetails)
        End Get
    End Property
#End Region

#Region "Cancel Event"
    Public ReadOnly Property CalendarEventCancelCommand As ICommand
        Get
            ' Shares its handler with CancelStaffEventCommand, so both commands cancel the same
            ' way.
            Return New RelayCommand(AddressOf OnCancelStaffEvent)
        End Get
    End Property
#End Region

#Region "Search Panel Title"
    Private m_SearchPanelTitle As String
    Public Property SearchPanelTitle As String
        Get
            Return m_SearchPanelTitle
        End Get
        Set(ByVal value As String)
            m_SearchPanelTitle = value
            RaisePropertyChanged("SearchPanelTitle")
        End Set
    End Property
    Private Sub OnStaffEventSearchMakeVisible(ByVal Value As Object)
        SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowStaffEventSearchPanel
        IsSearchPanelVisible = True
        IsSearchPanelExpanded = True
        SearchPanelTitle = "Search - Staff Events"
    End Sub

#End Region

#Region "Create Event"

    ''' <summary>
    ''' Opening or closing the details pane also notifies IsClinicMasterCalendarEnabled, so bindings
    ''' on that property re-read it.
    ''' </summary>
    Public Property StaffEventDetailsVisible As Boolean
        Get
            Return m_StaffEventDetailsVisible
        End Get
        Set(ByVal value As Boolean)
            m_StaffEventDetailsVisible = value
            RaisePropertyChanged("StaffEventDetailsVisible", "IsClinicMasterCalendarEnabled")
        End Set
    End Property
    Public ReadOnly Property StaffEventDetailsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPreStaffEventCreate)
        End Get
    End Property

    Private Sub OnPreStaffEventCreate(ByVal Value As Object)
        ' Passing Nothing opens a blank pane for creating a new staff event.
        ContinueCreateStaffEvent(Nothing)
    End Sub

    ''' <summary>
    ''' Builds a fresh details pane, for a new event or for an existing Meeting. It hooks the pane's
    ''' completion and staff search events and shares this view model's message box with it.
    ''' Handlers are attached to each new pane instance.
    ''' </summary>
    Private Sub ContinueCreateStaffEvent(ByVal Meeting As Meeting)

        If Meeting Is Nothing Then 'create

            StaffEventDetails = New StaffEventDetails

        Else

            StaffEventDetails = New StaffEventDetails(Meeting)
        End If

        AddHandler StaffEventDetails.AppointmentsScheduledOrCancelled, AddressOf OnStaffEventsScheduled

        AddHandler StaffEventDetails.OnWICStaffSearchClicked, AddressOf OnWICStaffSearchClicked

        If MessageBoxVM Is Nothing Then
            MessageBoxVM = New MessageBoxVM
        End If
        StaffEventDetails.MessageBoxVM = Me.MessageBoxVM

        StaffEventDetailsVisible = True
    End Sub

    Private Sub OnWICStaffSearchClicked(ByVal IsCompleted As Boolean)
        ' While the staff search is running, the details pane is hidden. It shows again once the
        ' search reports completion.
        StaffEventDetailsVisible = Not IsCompleted
    End Sub

#End Region

    ''' <summary>
    ''' A time slot activation opens details only when the command parameter carried in
    ''' EventParameters is a Meeting.
    ''' </summary>
    Protected Overrides Sub OnTimeSlotActivated(ByVal Param As Object)

        If TypeOf Param Is EventParameters Then
            Dim _Obj As Object = CType(Param, EventParameters).CommandParameter
            OpenCalendarEventDetails(_Obj)
        End If

    End Sub

    Private Sub OpenCalendarEventDetails(ByVal Param As Object)

        If TypeOf Param Is Meeting Then
            ContinueCreateStaffEvent(CType(Param, Meeting))
        End If

    End Sub

#Region "Cancel Staff Event"

    Public ReadOnly Property CancelStaffEventCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelStaffEvent)
        End Get
    End Property

    Private Sub OnCancelStaffEvent(ByVal Value As Object)
        ' The key used here matches the one AddValidationError uses below, so the previous cancel
        ' error is removed before it is checked again.
        ClearValidationErrors("CancelStaffEvent")

        If (SelectedEvents IsNot Nothing) AndAlso (SelectedEvents.Count > 0) Then
            ' Only Meeting events can be cancelled here. A selection with no meetings gets an
            ' error instead of the confirmation box.
            Dim _Meetings As List(Of ICalendarEvent) = SelectedEvents.Where(Function(_Cond) _Cond.EventType = CalendarEventType.Meeting).ToList()
            Dim MeetingIDs As New List(Of Integer)

            If _Meetings.Count = 0 Then

                AddValidationError("CancelStaffEvent", "You cannot cancel a Class or Appointment using this Functionality", MessageType.Erratum)

            Else

                MeetingIDs = SelectedEvents.Where(Function(_Event) _Event.EventSubType.EventType = CalendarEventType.Meeting).Select(Function(_Event) _Event.ID).ToList()

                If MeetingIDs.Count > 0 Then
                    ' The meeting IDs travel as the box's parameter, and OnCancelStaffEventConfirm
                    ' reads them back from PassedParameter.
                    ShowMessageBox("Are you sure you want to cancel selected Staff Event(s)?", _
                                   "Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Information, MeetingIDs, AddressOf OnCancelStaffEventConfirm, False, False)
                End If
            End If
        Else

            ShowMessageBox("Please select at least one Staff Event.", _
                           "Information!", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
        End If
    End Sub

    Private Sub OnCancelStaffEventConfirm(ByVal e As MessageBoxButtonPressedEventArgs)

        ' Either answer resets the desired selected events. Only a successful Yes also reloads the
        ' current context. A failed cancel shows an error and keeps the calendar as it was.
        If e.Result = MessageBoxResult.Yes Then
            If (AppointmentModule.CancelStaffEvents(CType(e.PassedParameter, List(Of Integer)))) Then
                DesiredSelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)
                RefreshActiveContextCalendarData()
            Else
                ShowMessageBox("Unknown error occurred while cancelling the Staff Events", _
                               "Error", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            End If

        Else
            DesiredSelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)
        End If
    End Sub

#End Region

End Class
