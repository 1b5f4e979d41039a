' Drives a calendar of vendor training and staff training events on top of CalendarViewModelBase,
' switching between task contexts handed out by VendorCalendarTaskManager. The type of the current
' SearchEngine picks the branch in most methods: VendorTrainingCalendarSearchEngine for vendor
' events, StaffTrainingCalendarSearchEngine for staff events. A search runs as DoSearch, then
' OnSearch, then the base search. Completion comes back through the SearchCompleted event
' subscribed in PageLoaded, and OnSearchCompleted then picks a selected date and posts a result
' count. Navigation handlers rebuild the date range and search again, with m_DesiredSelectedDate
' carrying the intended day across searches. Staff event details open in place, while vendor event
' details are handed to VendorShell.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports System.Windows.Input
Imports Tormevo.Model

Public Class VendorTrainingMasterCalendarVM
    Inherits CalendarViewModelBase(Of VendorCalendarTaskContext)

#Region "Vars"
    ''' <summary>
    ''' Shared by every instance of this view model, so the last call to
    ''' InitializeViewModelForNewTask or OnSearchWithNoSearchCompleteMessage decides what
    ''' CalendarSearchCriteria returns for all of them.
    ''' </summary>
    Private Shared m_CalendarSearchCriteria As MasterCalendarSearchCriteria
    ''' <summary>
    ''' Shared across instances and read only by SearchTypeDisplayText.
    ''' </summary>
    Private Shared m_CalendarSearchType As VendorTrainingMasterCalendarSearchType
    ''' <summary>
    ''' Created on first read of VendorTrainingEventSearchPanel, which also wires its SearchClicked
    ''' event.
    ''' </summary>
    Private m_VendorTrainingEventSearch As VendorTrainingEventSearch
    Private m_CurrNavigationMode As Integer
    ''' <summary>
    ''' Replaced by the vendor training title when that search panel is shown.
    ''' </summary>
    Private m_SearchPanelTitle As String = "Search"
    ''' <summary>
    ''' Rebuilt on every read of ValidationErrors.
    ''' </summary>
    Private m_Errors As IEnumerable(Of Tuple(Of String, MessageType))
    ''' <summary>
    ''' Snapshot of the active context taken just before a manual search swaps in a different
    ''' context.
    ''' </summary>
    Private m_PreviousActiveContextBeforeManualSearchPanel As VendorCalendarTaskContext

    ''' <summary>
    ''' The start and end defaults are now and 90 days on. They feed the staff search panel and
    ''' reach the criteria only when OnStaffTrainingEventSearch runs.
    ''' </summary>
    Private m_staffTrainingSearchStartDate As Date = TormevoDateTime.Now()
    Private m_staffTrainingSearchEndDate As Date = TormevoDateTime.Now.AddDays(90)
    ''' <summary>
    ''' Holds the staff training type picked in the panel. Its setter also writes the ID into the
    ''' active criteria.
    ''' </summary>
    Private m_SelectedStaffTrainingSearchType As StaffTrainingTypeVM = Nothing
    ''' <summary>
    ''' Loaded once by the constructor that takes a task context. With the parameterless constructor
    ''' it stays Nothing.
    ''' </summary>
    Private m_StaffTrainingSearchTypes As ThreadSafeObservableCollection(Of StaffTrainingTypeVM)
    Private m_StaffTrainingEventDetailsVisible As Boolean
    ''' <summary>
    ''' The in-place staff event editor. Each open replaces it with a new instance whose
    ''' AppointmentsScheduledOrCancelled event is routed to OnStaffTrainingEventsScheduled.
    ''' </summary>
    Private m_StaffTrainingEventDetails As StaffTrainingEventDetails

    ''' <summary>
    ''' The button flags below are set only in staff mode by InitializeViewModelForNewTask. None of
    ''' them is cleared again in this class.
    ''' </summary>
    Private m_IsReturnToViewButtonVisible As Boolean = False
    Private m_ShowEditStaffTrainingDetailsButton As Boolean
    Private m_ShowStaffTrainingScheduleButton As Boolean
    ''' <summary>
    ''' Becomes True when the task context's engine is the staff training engine. PageTitle reads it
    ''' to append the staff name.
    ''' </summary>
    Private m_IsViewModelInStaffTrainingMode As Boolean = False

#End Region
#Region " Properties "

    ''' <summary>
    ''' Exposes the shared criteria field, so every instance returns the same object.
    ''' </summary>
    Public Shared ReadOnly Property CalendarSearchCriteria() As MasterCalendarSearchCriteria
        Get
            Return VendorTrainingMasterCalendarVM.m_CalendarSearchCriteria
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the search panel on first read.
    ''' </summary>
    Public Property VendorTrainingEventSearchPanel() As VendorTrainingEventSearch
        Get
            If (m_VendorTrainingEventSearch Is Nothing) Then
                m_VendorTrainingEventSearch = New VendorTrainingEventSearch()
                ' The handler is attached only when the getter creates the panel. A panel assigned
                ' through the setter does not raise OnSearchCriteriaChanged from here.
                AddHandler m_VendorTrainingEventSearch.SearchClicked, AddressOf OnSearchCriteriaChanged
            End If
            Return m_VendorTrainingEventSearch
        End Get
        Set(ByVal value As VendorTrainingEventSearch)
            m_VendorTrainingEventSearch = value
        End Set
    End Property

    Public ReadOnly Property SearchTypeDisplayText() As String
        Get
            ' ToString on the enum gives the member name, which is what gets displayed.
            Return m_CalendarSearchType.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Gathers the base errors, then the search panel's errors, then the vendor event details
    ''' errors if details exist. Reading this creates the search panel when there is none. Concat is
    ''' deferred, so the sources are read only when the caller enumerates the result.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            m_Errors = MyBase.ValidationErrors
            m_Errors = m_Errors.Concat(Me.VendorTrainingEventSearchPanel.ValidationErrors)
            If (VendorTrainingEventDetails IsNot Nothing) Then
                m_Errors = m_Errors.Concat(Me.VendorTrainingEventDetails.ValidationErrors)
            End If

            Return m_Errors
        End Get
    End Property

    Public Overrides Property PageTitle() As String
        Get
            Return MyBase.PageTitle
        End Get
        Set(ByVal value As String)
            ' In staff mode the staff name from the criteria is appended. For example, setting
            ' "Calendar" with StaffName S stores "Calendar (S)". An empty name, or criteria of
            ' another type, stores the value unchanged.
            If m_IsViewModelInStaffTrainingMode = True Then
                Dim myCriteria = TryCast(ActiveTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
                If myCriteria IsNot Nothing AndAlso Not String.IsNullOrEmpty(myCriteria.StaffName) Then
                    MyBase.PageTitle = value & " (" & myCriteria.StaffName & ")"
                Else
                    MyBase.PageTitle = value
                End If
            Else
                MyBase.PageTitle = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set by DoSearch and read by ShowSearchResultCountMessage to decide whether a count message
    ''' is posted.
    ''' </summary>
    Private Property ShowSearchResultCount As Boolean

#End Region


    ''' <summary>
    ''' The order of steps matters. The training types must be loaded before
    ''' InitializeViewModelForNewTask, because that method selects from them. The first search
    ''' passes False, so the opening load posts no count message.
    ''' </summary>
    Public Sub New(ByVal _CalendarTaskContext As VendorCalendarTaskContext)
        MyBase.New(_CalendarTaskContext)

        Me.MessageBoxVM = New MessageBoxVM
        m_StaffTrainingSearchTypes = StaffTrainingTypeVM.GetAllStaffTrainingTypes()

        Me.InitializeViewModelForNewTask(_CalendarTaskContext)
        ' ShowSearchResultCount is assigned only after OnSearch returns, so the flag governs only
        ' those completions that arrive after that point.
        DoSearch(Me.SearchCriteria, False)
        HelpLink = Help.Vendor_Training_Calendar
    End Sub


    ''' <summary>
    ''' Builds an instance with no task context, no training types and no initial search.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.MessageBoxVM = New MessageBoxVM()
        HelpLink = Help.Vendor_Training_Calendar
    End Sub


    ''' <summary>
    ''' Stores the passed criteria in the shared field, then switches on staff mode when the
    ''' context's engine is the staff training engine. It copies the criteria dates into the panel
    ''' fields and picks a training type. When a training history is present, the type matching the
    ''' criteria ID is chosen and the schedule button is enabled. Otherwise the first type in the
    ''' list is chosen. The type setter writes into ActiveTaskContext's criteria, not into the
    ''' passed context's criteria.
    ''' </summary>
    Public Sub InitializeViewModelForNewTask(ByVal passedCalendarTaskContext As VendorCalendarTaskContext)

        m_CalendarSearchCriteria = CType(passedCalendarTaskContext.SearchCriteria, MasterCalendarSearchCriteria)
        If TypeOf passedCalendarTaskContext.SearchEngine Is StaffTrainingCalendarSearchEngine Then
            m_IsViewModelInStaffTrainingMode = True
            m_ShowEditStaffTrainingDetailsButton = True
            Dim myCriteria = TryCast(passedCalendarTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
            StaffTrainingSearchStartDate = myCriteria.StartDate
            StaffTrainingSearchEndDate = myCriteria.EndDate
            If (myCriteria.StaffTrainingHistory IsNot Nothing) Then
                ' StaffTrainingTypeID.Value must have a value here. SingleOrDefault gives Nothing
                ' when no type matches, and the setter then keeps the earlier selection. It throws
                ' when two types share the ID.
                SelectedStaffTrainingSearchType = m_StaffTrainingSearchTypes.Where(Function(x) x.ID = myCriteria.StaffTrainingTypeID.Value).SingleOrDefault()
                m_ShowStaffTrainingScheduleButton = True
            Else
                ' With no training history, the first type in the list becomes the default
                ' selection when the list is not empty.
                If m_StaffTrainingSearchTypes IsNot Nothing AndAlso m_StaffTrainingSearchTypes.Count > 0 Then
                    SelectedStaffTrainingSearchType = m_StaffTrainingSearchTypes.Item(0)
                End If
            End If
            IsReturnToViewButtonVisible = True
        End If
    End Sub

    Private Sub RefreshActiveContextCalendarData()
        ' Searches the active context's criteria again and shows the count message.
        DoSearch(ActiveTaskContext.SearchCriteria, True)
    End Sub

    ''' <summary>
    ''' Handles the search panel's SearchClicked event. It remembers the view mode and restores it
    ''' after the context switch, so the user's Day, Week or Month choice survives. It saves the
    ''' current context so the user can return to it, collapses the panel and tells the engine the
    ''' chosen search type.
    ''' </summary>
    Private Sub OnSearchCriteriaChanged(ByVal Criteria As MasterCalendarSearchCriteria, ByVal SearchType As VendorTrainingMasterCalendarSearchType)
        Dim ViewMode As CalendarViewMode = Me.ViewMode
        'Saving the active context into a wrapper context so that user can return to current view by clicking on search button again
        m_PreviousActiveContextBeforeManualSearchPanel = New VendorCalendarTaskContext
        SaveActiveContext(m_PreviousActiveContextBeforeManualSearchPanel)

        IsSearchPanelExpanded = False
        If TypeOf SearchEngine Is VendorTrainingCalendarSearchEngine Then
            CType(SearchEngine, VendorTrainingCalendarSearchEngine).CalendarSearchType = SearchType
        Else
            CType(SearchEngine, StaffTrainingCalendarSearchEngine).CalendarSearchType = SearchType
        End If

        ' Each search type loads its own task context. Only the scheduled vendor search also
        ' switches the panel to the vendor class search view.
        If (SearchType = VendorTrainingMasterCalendarSearchType.ScheduledVendorTrainingEventSearch) Then
            LoadActiveContext(VendorCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.ScheduledVendorTrainingEventsTaskContext))
            Me.SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowVendorTrainingClassSearchPanel
        ElseIf (SearchType = VendorTrainingMasterCalendarSearchType.DefaultVendorTrainingEventSearch) Then
            LoadActiveContext(VendorCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.DeafultVendorTrainingEventsTaskContext))
        ElseIf (SearchType = VendorTrainingMasterCalendarSearchType.ScheduledStaffTrainingEventSearch) Then
            LoadActiveContext(VendorCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.StaffTrainingDefaultViewEventsTaskContext))
            ' For staff searches the loaded context's dates and type are copied into the panel
            ' fields, so the panel shows what that context searches for.
            Dim currentSearchCriteria As ScheduledStaffTrainingEventSearchCriteria = TryCast(ActiveTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
            If currentSearchCriteria IsNot Nothing Then
                StaffTrainingSearchStartDate = currentSearchCriteria.StartDate
                StaffTrainingSearchEndDate = currentSearchCriteria.EndDate
                ' StaffTrainingTypeID is nullable. When it has no value the comparison yields
                ' Nothing, which If treats as False, so the current selection is kept.
                If (currentSearchCriteria.StaffTrainingTypeID > 0) Then
                    SelectedStaffTrainingSearchType = m_StaffTrainingSearchTypes.Where(Function(x) x.ID = currentSearchCriteria.StaffTrainingTypeID.Value).SingleOrDefault()
                End If
            End If
        End If
        ' The loaded context supplies the engine and settings, while the panel supplies the
        ' criteria, which replace the context's own criteria before the search.
        ActiveTaskContext.SearchCriteria = Criteria
        Me.ViewMode = ViewMode
        DoSearch(SearchCriteria, True)
    End Sub

    ''' <summary>
    ''' Starts a search, then records whether its completion should post a count message. ShowStatus
    ''' defaults to True.
    ''' </summary>
    Protected Sub DoSearch(ByVal [Param] As Object, Optional ByVal ShowStatus As Boolean = True)
        OnSearch([Param])
        ShowSearchResultCount = ShowStatus
    End Sub

    Protected Overrides Sub OnSearch(ByVal [Param] As Object)
        ' Any criteria that is not a MasterCalendarSearchCriteria throws here. Nothing passes
        ' through as Nothing.
        SearchCriteria = CType([Param], MasterCalendarSearchCriteria)
        MyBase.OnSearch(SearchCriteria)
    End Sub

    ''' <summary>
    ''' Re-runs the active criteria while keeping the user on the same day. In day view the selected
    ''' date becomes the desired date, which UpdateSelectedDate restores after the search.
    ''' </summary>
    Private Sub RefreshCalendarData()
        Dim ViewMode As CalendarViewMode = Me.ViewMode

        If (Me.ViewMode = CalendarViewMode.Day) Then
            m_DesiredSelectedDate = Me.SelectedDate
        End If
        Me.ViewMode = ViewMode
        DoSearch(ActiveTaskContext.SearchCriteria, True)
    End Sub

    ''' <summary>
    ''' Steps back one period from the selected date, or from today when none is selected. Day view
    ''' moves one day and goes through OnMonthChanged, which searches the whole month around that
    ''' day. Week view only moves SelectedDate seven days and starts no search here. Month and grid
    ''' views go to the 1st of the previous month. For example, from the 31st of March DateAdd
    ''' clamps to the last day of February, and the 1st of February is then built.
    ''' </summary>
    Protected Overrides Sub OnPrevious(ByVal Value As Object)
        Dim currentDate As Date = TormevoDate.Today.Date
        If SelectedDate.HasValue Then currentDate = SelectedDate.Value
        Select Case ViewMode
            Case CalendarViewMode.Day
                currentDate = DateAdd(DateInterval.Day, -1, currentDate)
                OnMonthChanged(currentDate)
            Case CalendarViewMode.Week
                SelectedDate = DateAdd(DateInterval.Day, -7, currentDate)
            Case CalendarViewMode.Month, CalendarViewMode.DataGrid
                currentDate = DateAdd(DateInterval.Month, -1, currentDate)
                currentDate = New DateTime(currentDate.Year, currentDate.Month, 1)
                OnMonthChanged(currentDate)
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors OnPrevious forward. For example, from the 31st of January in day view the new date
    ''' is the 1st of February, so OnMonthChanged searches February. In month view DateAdd clamps
    ''' the 31st to the end of February before the 1st of February is built.
    ''' </summary>
    Protected Overrides Sub OnNext(ByVal Value As Object)
        Dim currentDate As Date = TormevoDate.Today.Date
        If SelectedDate.HasValue Then currentDate = SelectedDate.Value
        Select Case ViewMode
            Case CalendarViewMode.Day
                currentDate = DateAdd(DateInterval.Day, 1, currentDate)
                OnMonthChanged(currentDate)
            Case CalendarViewMode.Week
                SelectedDate = DateAdd(DateInterval.Day, 7, currentDate)
            Case CalendarViewMode.Month, CalendarViewMode.DataGrid
                currentDate = DateAdd(DateInterval.Month, 1, currentDate)
                currentDate = New DateTime(currentDate.Year, currentDate.Month, 1)
                OnMonthChanged(currentDate)
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the criteria range to the full month that contains the requested date and searches
    ''' it. A Date parameter also becomes the desired selected date. Any other parameter falls back
    ''' to CurrentYear and CurrentMonth, whose Value must then be set.
    ''' </summary>
    Protected Overrides Sub OnMonthChanged(ByVal [Param] As Object)
        ' Because the Month is being changed, I should adjust the search start and end date based the SelectedDate.
        Dim newYear As Integer
        Dim newMonth As Integer
        If Param IsNot Nothing AndAlso TypeOf (Param) Is Date Then
            Dim desiredDate As Date = CType(Param, Date)
            m_DesiredSelectedDate = desiredDate
            newYear = desiredDate.Year
            newMonth = desiredDate.Month
        Else
            ' Get the Year/Month from the Currnet Month and Year
            newYear = CurrentYear.Value
            newMonth = CurrentMonth.Value
        End If

        ' Both bounds are at midnight. In a leap-year February the range runs from the 1st to the
        ' 29th, because DaysInMonth returns 29.
        SearchCriteria.StartDate = New DateTime(newYear, newMonth, 1)
        SearchCriteria.EndDate = New DateTime(newYear, newMonth, Date.DaysInMonth(newYear, newMonth))

        ' The changed criteria are stored back in the active context, so later refreshes and
        ' RefreshActiveContextCalendarData search the same month.
        ActiveTaskContext.SearchCriteria = SearchCriteria

        DoSearch(ActiveTaskContext.SearchCriteria, True)
    End Sub

    Protected Overrides Sub OnHome(ByVal Value As Object)
        ' Home always returns to the default vendor training context, whatever search type was
        ' active.
        LoadActiveContext(VendorCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.DeafultVendorTrainingEventsTaskContext))
        DoSearch(SearchCriteria)
    End Sub

    Protected Overrides Sub OnRefresh(ByVal Value As Object)
        RefreshCalendarData()
    End Sub

    ''' <summary>
    ''' The selected date is set first, because the count message builds its date window from
    ''' SelectedDate and ViewMode.
    ''' </summary>
    Protected Overrides Sub OnSearchCompleted(ByVal [Param] As Object)
        UpdateSelectedDate()
        ShowSearchResultCountMessage()
    End Sub

    ''' <summary>
    ''' Chooses the day to select after a search, in two independent blocks keyed on the engine
    ''' type. When the desired date lies inside the criteria range, that date is chosen. The lookup
    ''' for an event day on that date can only return the same date. Otherwise, scheduled searches
    ''' take the first day in the results that has events. Failing that, today is chosen if it lies
    ''' in [StartDate, EndDate), else StartDate. For example, a month that lies wholly before today
    ''' and has no events selects its 1st.
    ''' </summary>
    Private Sub UpdateSelectedDate()
        Dim vendorSelectedDate As Date? = Nothing
        Dim staffSelectedDate As Date? = Nothing
        Dim vendorCalendarSearchType As VendorTrainingMasterCalendarSearchType
        If TypeOf SearchEngine Is VendorTrainingCalendarSearchEngine Then
            vendorCalendarSearchType = CType(SearchEngine, VendorTrainingCalendarSearchEngine).CalendarSearchType
            Dim vendorSearchResourceDay As IResourceDay = Nothing
            ' Inside the range the result is the desired date, whether or not that day has events.
            If m_DesiredSelectedDate.HasValue AndAlso (SearchCriteria.StartDate <= m_DesiredSelectedDate.Value AndAlso SearchCriteria.EndDate >= m_DesiredSelectedDate.Value) Then
                If (vendorCalendarSearchType = VendorTrainingMasterCalendarSearchType.ScheduledVendorTrainingEventSearch) Then
                    vendorSearchResourceDay = FilteredResult.ResourceDaysWithAllChildren.FirstOrDefault(Function(_RD As IResourceDay)
                                                                                                            Return _RD.Date = m_DesiredSelectedDate.Value AndAlso
                                                 _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0
                                                                                                        End Function)
                End If
                If vendorSearchResourceDay IsNot Nothing Then
                    vendorSelectedDate = vendorSearchResourceDay.Date
                Else
                    vendorSelectedDate = m_DesiredSelectedDate
                End If
            Else
                ' Without results, only the date-range rules apply.
                If FilteredResult IsNot Nothing Then
                    If (vendorCalendarSearchType = VendorTrainingMasterCalendarSearchType.ScheduledVendorTrainingEventSearch) Then
                        vendorSearchResourceDay = FilteredResult.ResourceDaysWithAllChildren.FirstOrDefault(Function(_RD As IResourceDay)
                                                                                                                Return _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0
                                                                                                            End Function)
                    End If
                    If vendorSearchResourceDay IsNot Nothing Then
                        vendorSelectedDate = vendorSearchResourceDay.Date
                    ElseIf (SearchCriteria.StartDate <= TormevoDate.Today.Date AndAlso SearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        vendorSelectedDate = TormevoDate.Today.Date
                    ElseIf (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso SearchCriteria.EndDate < TormevoDate.Today.Date) OrElse
                                (SearchCriteria.StartDate > TormevoDate.Today.Date AndAlso SearchCriteria.EndDate > TormevoDate.Today.Date) OrElse
                                (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso SearchCriteria.EndDate >= TormevoDate.Today.Date) Then
                        ' If Selected Date has no Event the Select the first day (if the Today not fall within that month)
                        vendorSelectedDate = SearchCriteria.StartDate
                    End If
                Else
                    If (SearchCriteria.StartDate <= TormevoDate.Today.Date AndAlso SearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        vendorSelectedDate = TormevoDate.Today.Date
                    ElseIf (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso SearchCriteria.EndDate < TormevoDate.Today.Date) OrElse
                            (SearchCriteria.StartDate > TormevoDate.Today.Date AndAlso SearchCriteria.EndDate > TormevoDate.Today.Date) OrElse
                            (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso SearchCriteria.EndDate >= TormevoDate.Today.Date) Then
                        'If Selected Date has no Event the Select the first day (if the Today not fall within that month)
                        vendorSelectedDate = SearchCriteria.StartDate
                    End If
                End If
            End If

            ' CurrentMonth and CurrentYear follow the chosen date, so OnMonthChanged without a
            ' Date argument navigates from it.
            If vendorSelectedDate.HasValue Then
                SelectedDate = vendorSelectedDate
                CurrentMonth = vendorSelectedDate.Value.Month
                CurrentYear = vendorSelectedDate.Value.Year
            End If
        End If

        ' Runs the same rules for the staff engine, with one difference. The fallback to today or
        ' StartDate runs whenever no event day was found, including when there are results but no
        ' day has events.
        If TypeOf SearchEngine Is StaffTrainingCalendarSearchEngine Then
            vendorCalendarSearchType = CType(SearchEngine, StaffTrainingCalendarSearchEngine).CalendarSearchType
            Dim vendorSearchResourceDay As IResourceDay = Nothing
            If m_DesiredSelectedDate.HasValue AndAlso (SearchCriteria.StartDate <= m_DesiredSelectedDate.Value AndAlso SearchCriteria.EndDate >= m_DesiredSelectedDate.Value) Then
                If (vendorCalendarSearchType = VendorTrainingMasterCalendarSearchType.ScheduledStaffTrainingEventSearch) Then
                    vendorSearchResourceDay = FilteredResult.ResourceDaysWithAllChildren.FirstOrDefault(Function(_RD As IResourceDay)
                                                                                                            Return _RD.Date = m_DesiredSelectedDate.Value AndAlso
                                                 _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0
                                                                                                        End Function)
                End If
                If vendorSearchResourceDay IsNot Nothing Then
                    staffSelectedDate = vendorSearchResourceDay.Date
                Else
                    staffSelectedDate = m_DesiredSelectedDate
                End If
            Else
                If FilteredResult IsNot Nothing Then
                    If (vendorCalendarSearchType = VendorTrainingMasterCalendarSearchType.ScheduledStaffTrainingEventSearch) Then
                        vendorSearchResourceDay = FilteredResult.ResourceDaysWithAllChildren.FirstOrDefault(Function(_RD As IResourceDay)
                                                                                                                Return _RD.ScheduledEvents IsNot Nothing AndAlso _RD.ScheduledEvents.Count > 0
                                                                                                            End Function)
                        If vendorSearchResourceDay IsNot Nothing Then
                            staffSelectedDate = vendorSearchResourceDay.Date
                        End If
                    End If
                End If

                If Not staffSelectedDate.HasValue Then
                    If (SearchCriteria.StartDate <= TormevoDate.Today.Date AndAlso SearchCriteria.EndDate > TormevoDate.Today.Date) Then
                        staffSelectedDate = TormevoDate.Today.Date
                    ElseIf (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso SearchCriteria.EndDate < TormevoDate.Today.Date) OrElse
                                (SearchCriteria.StartDate > TormevoDate.Today.Date AndAlso SearchCriteria.EndDate > TormevoDate.Today.Date) OrElse
                                (SearchCriteria.StartDate < TormevoDate.Today.Date AndAlso SearchCriteria.EndDate >= TormevoDate.Today.Date) Then
                        ' If Selected Date has no Event the Select the first day (if the Today not fall within that month)
                        staffSelectedDate = SearchCriteria.StartDate
                    End If
                End If
            End If

            If staffSelectedDate.HasValue Then
                SelectedDate = staffSelectedDate
                CurrentMonth = staffSelectedDate.Value.Month
                CurrentYear = staffSelectedDate.Value.Year
            End If

            ' When the desired date lay outside the range, it is replaced with the date actually
            ' chosen, so the next refresh lands there instead of on the stale day.
            If m_DesiredSelectedDate.HasValue AndAlso staffSelectedDate.HasValue AndAlso m_DesiredSelectedDate.Value <> staffSelectedDate.Value Then
                m_DesiredSelectedDate = staffSelectedDate
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts events in the window the calendar shows, using GetSearchStartDate and
    ''' GetSearchStartEndDate. A day summary counts only when its date falls in that window and its
    ''' group belongs to a node with ShowNode set. Event IDs are collected through AddUniqueItem,
    ''' and the message reports that list's size. With no FilteredResult the group list stays empty,
    ''' no summary qualifies, and the no-result message is posted.
    ''' </summary>
    Private Sub ShowSearchResultCountMessage()
        If ShowSearchResultCount = True Then
            Dim SearchStartDate As Date = GetSearchStartDate()
            Dim SearchEndDate As Date = GetSearchStartEndDate(SearchStartDate)
            Dim GroupList As Generic.List(Of CalendarGroup) = New Generic.List(Of CalendarGroup)
            Dim _EventList As Generic.List(Of Integer) = New Generic.List(Of Integer)

            If FilteredResult IsNot Nothing Then
                ' Distinct keeps a group that several visible nodes share from being listed twice.
                GroupList = (From Node In FilteredResult.NodeList
                             Where Node.ShowNode = True
                             Select Node.Group).Distinct.ToList()  ' Making sure we do not loop throug a repeating group
            End If

            ' Null event entries are skipped, and days with no ScheduledEvents add nothing.
            For Each _CalSummary In ResultSet.SearchCriteriaResult
                If SearchStartDate <= _CalSummary.Date AndAlso _CalSummary.Date <= SearchEndDate AndAlso GroupList.Contains(_CalSummary.Group) Then
                    If _CalSummary.ScheduledEvents IsNot Nothing Then
                        For Each _Event As ICalendarEvent In _CalSummary.ScheduledEvents
                            If _Event IsNot Nothing Then
                                _EventList.AddUniqueItem(_Event.ID)
                            End If
                        Next
                    End If
                End If
            Next

            If _EventList.Count > 0 Then
                PostStatusMessage(String.Format(StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.TrainingEventsFound, _EventList.Count.ToString))
            Else
                PostStatusMessage(StringTable.CaseLoad.InformationalMessages.NoResult)
            End If
        End If
    End Sub

#Region "Search Panel"

    Private m_IsSearchPanelVisible As Boolean
    Public Property IsSearchPanelVisible() As Boolean
        Get
            Return m_IsSearchPanelVisible
        End Get
        Set(ByVal Value As Boolean)
            ' The property name is raised after the field is set, so bindings read the new value.
            m_IsSearchPanelVisible = Value
            RaisePropertyChanged("IsSearchPanelVisible")
        End Set
    End Property

    Private m_IsSearchPanelExpanded As Boolean
    Public Property IsSearchPanelExpanded() As Boolean
        Get
            Return m_IsSearchPanelExpanded
        End Get
        Set(ByVal Value As Boolean)
            m_IsSearchPanelExpanded = Value
            RaisePropertyChanged("IsSearchPanelExpanded")
        End Set
    End Property

    Public Property SearchPanelTitle() As String
        Get
            Return m_SearchPanelTitle
        End Get
        Set(ByVal Value As String)
            m_SearchPanelTitle = Value
            RaisePropertyChanged("SearchPanelTitle")
        End Set
    End Property

    Public ReadOnly Property VendorTrainingSearchMakeVisibleCommand() As ICommand
        Get
            ' Each read builds a new RelayCommand bound to the same handler.
            Return New RelayCommand(AddressOf OnVendorTrainingSearchMakeVisible)
        End Get
    End Property

    Public ReadOnly Property HideSearchPanelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnHideSearchPanel)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Opens the panel in its vendor training class search view, expanded, and gives it a matching
    ''' title.
    ''' </summary>
    Private Sub OnVendorTrainingSearchMakeVisible(ByVal Value As Object)
        SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowVendorTrainingClassSearchPanel
        IsSearchPanelVisible = True
        IsSearchPanelExpanded = True
        SearchPanelTitle = "Search - Vendor Training Events"
    End Sub

    ''' <summary>
    ''' Hides and collapses the panel and sets its view mode to ShowNone. The title keeps its last
    ''' value.
    ''' </summary>
    Private Sub OnHideSearchPanel(ByVal Value As Object)
        SearchPanelViewMode = CalendarOptions.SearchPanelViewModes.ShowNone
        IsSearchPanelVisible = False
        IsSearchPanelExpanded = False
    End Sub

    ''' <summary>
    ''' Opens an event when exactly one selected event is a Meeting. Otherwise it takes the Meeting
    ''' from the EventParameters CommandParameter. A parameter that is not a Meeting becomes
    ''' Nothing, which both handlers treat as a request for a new event. The staff engine opens the
    ''' editor in place, and every other engine redirects to the vendor details page.
    ''' </summary>
    Protected Overrides Sub OnTimeSlotActivated(ByVal [Param] As Object)
        If SelectedEvents.Count = 1 AndAlso TypeOf SelectedEvents(0) Is Meeting Then
            Dim selectedMeeting As Meeting = DirectCast(SelectedEvents(0), Meeting)
            If TypeOf SearchEngine Is StaffTrainingCalendarSearchEngine Then
                ContinueCreateStaffTrainingEvent(selectedMeeting)
            Else
                ContinueCreateVendorTrainingEvent(selectedMeeting)
            End If
        Else
            Dim paramData As EventParameters = TryCast([Param], EventParameters)
            If Not IsNothing(paramData) Then
                Dim model As Meeting = TryCast(paramData.CommandParameter, Meeting)
                If TypeOf SearchEngine Is StaffTrainingCalendarSearchEngine Then
                    ContinueCreateStaffTrainingEvent(model)
                Else
                    ContinueCreateVendorTrainingEvent(model)
                End If
            End If
        End If
    End Sub

#Region "Vendor Training Event Details"

    Private m_VendorTrainingEventDetailsVisible As Boolean
    Public Property VendorTrainingEventDetailsVisible() As Boolean
        Get
            Return m_VendorTrainingEventDetailsVisible
        End Get
        Set(ByVal Value As Boolean)
            m_VendorTrainingEventDetailsVisible = Value
            ' Also raises IsVendorTrainingMasterCalendarEnabled, because that property is derived
            ' from this flag.
            RaisePropertyChanged("VendorTrainingEventDetailsVisible", "IsVendorTrainingMasterCalendarEnabled")
        End Set
    End Property

    Private m_VendorTrainingEventDetails As VendorTrainingEventDetails
    ''' <summary>
    ''' Included in ValidationErrors whenever it is not Nothing.
    ''' </summary>
    Public Property VendorTrainingEventDetails() As VendorTrainingEventDetails
        Get
            Return m_VendorTrainingEventDetails
        End Get
        Set(ByVal Value As VendorTrainingEventDetails)
            m_VendorTrainingEventDetails = Value
            RaisePropertyChanged("VendorTrainingEventDetails")
        End Set
    End Property

    Public ReadOnly Property VendorTrainingEventDetailsCommand() As ICommand
        Get
            ' Creating from the toolbar passes no meeting, so a new event is built from the
            ' selected date.
            Return New RelayCommand(AddressOf OnCreateVendorTrainingEvent)
        End Get
    End Property

    Private Sub OnCreateVendorTrainingEvent(ByVal Value As Object)
        ContinueCreateVendorTrainingEvent(Nothing)
    End Sub

    ''' <summary>
    ''' With no meeting, builds a new 8:00 to 17:00 meeting on the later of today and the selected
    ''' date, so a selected day in the past is replaced by today. ToShortDateString and Date.Parse
    ''' both use the current culture, so the date survives the round trip. Both paths set
    ''' DoNotShowVendorHeader before handing the meeting to VendorShell.
    ''' </summary>
    Private Sub ContinueCreateVendorTrainingEvent(ByVal Meeting As Meeting)
        If (Meeting Is Nothing) Then
            Dim myDate As Date = TormevoDate.Today.Date
            If m_SelectedDate IsNot Nothing AndAlso m_SelectedDate > myDate Then myDate = m_SelectedDate

            VendorShell.RedirectToVendorTrainingEventDetails(New Meeting With {.StartTime = Date.Parse($"{myDate.ToShortDateString()}, 8:00:00"), .EndTime = Date.Parse($"{myDate.ToShortDateString()}, 17:00:00"), .DoNotShowVendorHeader = True})
        Else
            Meeting.DoNotShowVendorHeader = True
            VendorShell.RedirectToVendorTrainingEventDetails(Meeting)
        End If
    End Sub

    ''' <summary>
    ''' Stores the desired date first, so the search this handler starts selects it. Scheduled
    ''' reloads the default vendor context and searches it. Cancelled clears validation errors and
    ''' refreshes only when a scheduled vendor search is showing. Both outcomes hide the details.
    ''' </summary>
    Private Sub OnVendorTrainingEventsScheduled(ByVal Outcome As ManageAppointmentsOutcome, Optional ByVal DesiredSelectedDate As Date? = Nothing)
        If DesiredSelectedDate IsNot Nothing Then
            m_DesiredSelectedDate = DesiredSelectedDate
        End If

        SelectedAvailableEvents.Clear()

        Select Case Outcome
            Case ManageAppointmentsOutcome.Scheduled
                LoadActiveContext(VendorCalendarTaskManager.GetTaskContext(CalendarOptions.CalendarTaskContexts.DeafultVendorTrainingEventsTaskContext))
                ' Assigning Nothing to a Boolean property sets it to False.
                VendorTrainingEventDetailsVisible = Nothing
                DoSearch(ActiveTaskContext.SearchCriteria)
            Case ManageAppointmentsOutcome.Cancelled
                ClearAllValidationErrors()
                If TypeOf SearchEngine Is VendorTrainingCalendarSearchEngine AndAlso CType(SearchEngine, VendorTrainingCalendarSearchEngine).CalendarSearchType = VendorTrainingMasterCalendarSearchType.ScheduledVendorTrainingEventSearch Then
                    RefreshActiveContextCalendarData()
                End If
                VendorTrainingEventDetailsVisible = Nothing
        End Select
    End Sub

#End Region

#Region "Staff Training Event Details"

    Public ReadOnly Property OpenStaffTrainingDetails() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenStaffTrainingDetails)
        End Get
    End Property

    Public ReadOnly Property ScheduleSelectedTrainingSessionCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScheduleSelectedTrainingSession)
        End Get
    End Property

    Public ReadOnly Property StaffTrainingEventSearchCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnStaffTrainingEventSearch)
        End Get
    End Property

    Public ReadOnly Property StaffTrainingEventDetailsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCreateStaffTrainingEvent)
        End Get
    End Property

    Public ReadOnly Property CancelStaffEventCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelStaffEvent)
        End Get
    End Property

    ''' <summary>
    ''' Shares its handler with OpenStaffTrainingDetails, so both commands open an event through
    ''' OnTimeSlotActivated.
    ''' </summary>
    Public ReadOnly Property CalendarEventViewDetailsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenStaffTrainingDetails)
        End Get
    End Property

    Public ReadOnly Property CalendarEventCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalendarEventCancel)
        End Get
    End Property

    Public ReadOnly Property ReturnToViewCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnReturnToViewCommand)
        End Get
    End Property

    Public ReadOnly Property StaffTrainingSearchTypes() As ThreadSafeObservableCollection(Of StaffTrainingTypeVM)
        Get
            Return m_StaffTrainingSearchTypes
        End Get
    End Property

    ''' <summary>
    ''' A non-Nothing value is stored and its ID is written into the active criteria, which must be
    ''' ScheduledStaffTrainingEventSearchCriteria. Nothing is ignored, but the change is still
    ''' raised, so the bound control reads back the kept selection.
    ''' </summary>
    Public Property SelectedStaffTrainingSearchType() As StaffTrainingTypeVM
        Get
            Return m_SelectedStaffTrainingSearchType
        End Get
        Set(ByVal Value As StaffTrainingTypeVM)
            If Value IsNot Nothing Then
                m_SelectedStaffTrainingSearchType = Value
                Dim CurrentSearchCriteria As ScheduledStaffTrainingEventSearchCriteria = TryCast(ActiveTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
                CurrentSearchCriteria.StaffTrainingTypeID = m_SelectedStaffTrainingSearchType.ID
                ActiveTaskContext.SearchCriteria = CurrentSearchCriteria
            End If
            RaisePropertyChanged("SelectedStaffTrainingSearchType")
        End Set
    End Property

    ''' <summary>
    ''' Changing these dates does not touch the criteria until OnStaffTrainingEventSearch copies
    ''' them.
    ''' </summary>
    Public Property StaffTrainingSearchStartDate() As Date
        Get
            Return m_staffTrainingSearchStartDate
        End Get
        Set(ByVal Value As Date)
            m_staffTrainingSearchStartDate = Value
            RaisePropertyChanged("StaffTrainingSearchStartDate")
        End Set
    End Property

    Public Property StaffTrainingSearchEndDate() As Date
        Get
            Return m_staffTrainingSearchEndDate
        End Get
        Set(ByVal Value As Date)
            m_staffTrainingSearchEndDate = Value
            RaisePropertyChanged("StaffTrainingSearchEndDate")
        End Set
    End Property

    Public Property StaffTrainingEventDetailsVisible() As Boolean
        Get
            Return m_StaffTrainingEventDetailsVisible
        End Get
        Set(ByVal Value As Boolean)
            m_StaffTrainingEventDetailsVisible = Value
            ' Also raises IsStaffTrainingMasterCalendarEnabled, because that property is derived
            ' from this flag.
            RaisePropertyChanged("StaffTrainingEventDetailsVisible", "IsStaffTrainingMasterCalendarEnabled")
        End Set
    End Property

    Public Property StaffTrainingEventDetails() As StaffTrainingEventDetails
        Get
            Return m_StaffTrainingEventDetails
        End Get
        Set(ByVal Value As StaffTrainingEventDetails)
            m_StaffTrainingEventDetails = Value
            RaisePropertyChanged("StaffTrainingEventDetails")
        End Set
    End Property

    Public ReadOnly Property IsStaffTrainingMasterCalendarEnabled As Boolean
        Get
            ' The calendar is disabled while either details editor is visible. This property and
            ' the one below use the same expression.
            Return Not (Me.StaffTrainingEventDetailsVisible() Or VendorTrainingEventDetailsVisible())
        End Get
    End Property

    Public ReadOnly Property IsVendorTrainingMasterCalendarEnabled As Boolean
        Get
            Return Not (Me.StaffTrainingEventDetailsVisible() Or VendorTrainingEventDetailsVisible())
        End Get
    End Property

    ''' <summary>
    ''' Set only in InitializeViewModelForNewTask and raises no change notification, so it must hold
    ''' its value before the view binds.
    ''' </summary>
    Public ReadOnly Property ShowEditStaffTrainingDetailsButton As Boolean
        Get
            Return m_ShowEditStaffTrainingDetailsButton
        End Get
    End Property

    Public ReadOnly Property ShowStaffTrainingScheduleButton As Boolean
        Get
            Return m_ShowStaffTrainingScheduleButton
        End Get
    End Property

    ''' <summary>
    ''' Shows the button that leads back to the page named by ReturnToViewName. It is set to True in
    ''' staff mode.
    ''' </summary>
    Public Property IsReturnToViewButtonVisible As Boolean
        Get
            Return m_IsReturnToViewButtonVisible
        End Get
        Set(value As Boolean)
            m_IsReturnToViewButtonVisible = value
            RaisePropertyChanged("IsReturnToViewButtonVisible")
        End Set
    End Property

    ''' <summary>
    ''' Schedules the staff member from the criteria's training history into the session in Param,
    ''' which must be a Meeting. The history's training type must match the criteria type, or a
    ''' mismatch message is shown. The user is moved from available to selected staff, validation
    ''' runs, and the history's role is ticked. An invalid editor is shown for the user to finish. A
    ''' valid one is saved at once and navigates back when a return view is set.
    ''' </summary>
    Protected Sub OnScheduleSelectedTrainingSession(ByVal [Param] As Object)
        Dim currentSearchCriteria As ScheduledStaffTrainingEventSearchCriteria = TryCast(ActiveTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
        If currentSearchCriteria.StaffTrainingHistory.StaffTrainingTypeID = currentSearchCriteria.StaffTrainingTypeID Then
            Dim myValue = CType([Param], Meeting)
            ' Clearing first raises a change for Nothing, so bindings let go of the old editor
            ' before the new one is assigned.
            Me.StaffTrainingEventDetails = Nothing
            Me.StaffTrainingEventDetails = New StaffTrainingEventDetails(Me, myValue, currentSearchCriteria.ClinicIDs)
            AddHandler Me.StaffTrainingEventDetails.AppointmentsScheduledOrCancelled, AddressOf OnStaffTrainingEventsScheduled
            ' Items in both staff lists must be CalendarResource for these casts to succeed.
            Dim staffAvailability = Me.StaffTrainingEventDetails.AvailableStaffs.Any(Function(x) CType(x, CalendarResource).ID = currentSearchCriteria.StaffTrainingHistory.AppUserID)
            Dim staffScheduledAlready = Me.StaffTrainingEventDetails.SelectedStaffs.Any(Function(x) CType(x, CalendarResource).ID = currentSearchCriteria.StaffTrainingHistory.AppUserID)
            ' Only a user who is available and not yet selected is added. Otherwise one of the two
            ' messages below explains why.
            If staffAvailability AndAlso Not staffScheduledAlready Then
                Dim userAvailabilityData = Me.StaffTrainingEventDetails.AvailableStaffs.Where(Function(x) CType(x, CalendarResource).ID = currentSearchCriteria.StaffTrainingHistory.AppUserID).SingleOrDefault()
                Me.StaffTrainingEventDetails.SelectedStaffs.Add(userAvailabilityData)
                Me.StaffTrainingEventDetails.AvailableStaffs.Remove(userAvailabilityData)
                Me.StaffTrainingEventDetails.DoPreSaveValidation()
                Me.StaffTrainingEventDetails.ValidateSelectedResources()
                If Me.StaffTrainingEventDetails.AssociatedRoles.Count > 0 Then
                    Dim appRole = Me.StaffTrainingEventDetails.AssociatedRoles.Where(Function(x) x.Model.AppRoleID = currentSearchCriteria.StaffTrainingHistory.AppRoleID).FirstOrDefault()
                    If appRole IsNot Nothing Then appRole.IsChecked = True
                End If
                If Not Me.StaffTrainingEventDetails.IsValid Then
                    StaffTrainingEventDetailsVisible = True
                Else
                    ' Saving through the editor's own command runs its save logic without ever
                    ' showing the editor.
                    Me.StaffTrainingEventDetails.BPSaveCommand.Execute(Nothing)
                    If ActiveTaskContext.ReturnToViewName IsNot Nothing AndAlso ActiveTaskContext.ReturnToDataContext IsNot String.Empty Then
                        Dim manageStaffTrainingPage = TryCast(ActiveTaskContext.ReturnToDataContext, ManageStaffTraining)
                        ' The manage page is refreshed before navigation is published, so it shows
                        ' the new schedule when it appears.
                        manageStaffTrainingPage.RefreshAllUserTrainings()
                        Dim navigationManagerEvent As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
                        Dim NMPayload As New NavMgrNavigationPayload With {.View = ActiveTaskContext.ReturnToViewName, .ViewModel = manageStaffTrainingPage}
                        navigationManagerEvent.Publish(NMPayload)
                    End If
                End If
            Else
                If Not staffAvailability AndAlso Not staffScheduledAlready Then
                    ShowMessageBox(StringTable.Appointment.Scheduling.StaffTrainingEvent.ValidationErrorMessages.UserNotAvailable,
                                   StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.InformationTitle,
                                   MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
                ElseIf staffScheduledAlready Then
                    ' Reached when the user is already selected, whether or not they are also
                    ' listed as available.
                    ShowMessageBox(StringTable.Appointment.Scheduling.StaffTrainingEvent.ValidationErrorMessages.UserAlreadyScheduled,
                                   StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.InformationTitle,
                                   MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
                End If
            End If
        Else
            ShowMessageBox(StringTable.Appointment.Scheduling.StaffTrainingEvent.ValidationErrorMessages.TrainingTypeDoesNotMatch,
                           StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.InformationTitle,
                           MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
        End If

    End Sub

    Private Sub OnOpenStaffTrainingDetails(param As Object)
        ' Opening details reuses OnTimeSlotActivated, so this follows the same selected-event or
        ' parameter rules.
        OnTimeSlotActivated(param)
    End Sub

    ''' <summary>
    ''' Replaces the selection with just this event, so OnCancelStaffEvent prompts for exactly that
    ''' one. Value must be an ICalendarEvent.
    ''' </summary>
    Protected Overridable Sub OnCalendarEventCancel(ByVal Value As Object)
        If (Value IsNot Nothing) Then
            SelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)({CType(Value, ICalendarEvent)}.ToList)
            OnCancelStaffEvent(Value)
        End If
    End Sub

    ''' <summary>
    ''' Hides the staff editor and copies the panel dates and type into the active criteria, which
    ''' must be staff criteria. It then searches with the count message. When no type is selected,
    ''' the criteria keep their previous type ID.
    ''' </summary>
    Private Sub OnStaffTrainingEventSearch(ByVal Value As Object)
        Dim CurrentSearchCriteria As ScheduledStaffTrainingEventSearchCriteria = TryCast(ActiveTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
        StaffTrainingEventDetailsVisible = Nothing
        CurrentSearchCriteria.StartDate = StaffTrainingSearchStartDate
        CurrentSearchCriteria.EndDate = StaffTrainingSearchEndDate
        If SelectedStaffTrainingSearchType IsNot Nothing Then CurrentSearchCriteria.StaffTrainingTypeID = SelectedStaffTrainingSearchType.ID
        ActiveTaskContext.SearchCriteria = CurrentSearchCriteria
        DoSearch(ActiveTaskContext.SearchCriteria, True)
    End Sub

    Private Sub OnCreateStaffTrainingEvent(ByVal Value As Object)
        ContinueCreateStaffTrainingEvent(Nothing)
    End Sub

    ''' <summary>
    ''' With no meeting, builds an 8:00 to 17:00 meeting on the selected date, or on today when none
    ''' is selected. Unlike the vendor path, a past selected date is kept. The selected type's ID is
    ''' passed in, or 0 when there is none. With a meeting and staff criteria, the editor opens on
    ''' that meeting. When the criteria are not staff criteria, the meeting is redirected to the
    ''' vendor details page instead.
    ''' </summary>
    Private Sub ContinueCreateStaffTrainingEvent(ByVal Meeting As Meeting)
        Dim CurrentSearchCriteria As ScheduledStaffTrainingEventSearchCriteria = TryCast(ActiveTaskContext.SearchCriteria, ScheduledStaffTrainingEventSearchCriteria)
        Dim Node As ThreadSafeObservableCollection(Of Node) = SearchCriteriaResult.NodeList

        If (Meeting Is Nothing) Then
            Dim myDate As Date = Nothing
            If m_SelectedDate IsNot Nothing Then
                myDate = m_SelectedDate
            Else
                myDate = TormevoDate.Today.Date
            End If
            Me.StaffTrainingEventDetails = Nothing
            Me.StaffTrainingEventDetails = New StaffTrainingEventDetails(Me, New Meeting With {.StartTime = Date.Parse($"{myDate.ToShortDateString()}, 8:00:00"), .EndTime = Date.Parse($"{myDate.ToShortDateString()}, 17:00:00")}, CurrentSearchCriteria.ClinicIDs, If(SelectedStaffTrainingSearchType IsNot Nothing, SelectedStaffTrainingSearchType.ID, 0))
            AddHandler Me.StaffTrainingEventDetails.AppointmentsScheduledOrCancelled, AddressOf OnStaffTrainingEventsScheduled
            StaffTrainingEventDetailsVisible = True
        Else
            Me.StaffTrainingEventDetails = Nothing
            If Not IsNothing(CurrentSearchCriteria) Then
                Me.StaffTrainingEventDetails = New StaffTrainingEventDetails(Me, Meeting, CurrentSearchCriteria.ClinicIDs)
                AddHandler Me.StaffTrainingEventDetails.AppointmentsScheduledOrCancelled, AddressOf OnStaffTrainingEventsScheduled
                StaffTrainingEventDetailsVisible = True
                ' The editor shares this view model's message box, and one is created first if it
                ' is missing.
                If Me.MessageBoxVM Is Nothing Then Me.MessageBoxVM = New MessageBoxVM
                Me.StaffTrainingEventDetails.MessageBoxVM = Me.MessageBoxVM
            Else
                Meeting.DoNotShowVendorHeader = True
                VendorShell.RedirectToVendorTrainingEventDetails(Meeting)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the desired date before searching so UpdateSelectedDate selects it. Unlike the vendor
    ''' handler, Scheduled searches the current context without loading another one. Cancelled
    ''' refreshes only when a scheduled staff search is showing, and both outcomes hide the editor.
    ''' </summary>
    Private Sub OnStaffTrainingEventsScheduled(ByVal Outcome As ManageAppointmentsOutcome, Optional ByVal DesiredSelectedDate As Date? = Nothing)
        If DesiredSelectedDate IsNot Nothing Then
            m_DesiredSelectedDate = DesiredSelectedDate
        End If

        SelectedAvailableEvents.Clear()

        Select Case Outcome
            Case ManageAppointmentsOutcome.Scheduled
                StaffTrainingEventDetailsVisible = Nothing

                DoSearch(ActiveTaskContext.SearchCriteria)
            Case ManageAppointmentsOutcome.Cancelled
                ClearAllValidationErrors()

                If TypeOf SearchEngine Is StaffTrainingCalendarSearchEngine AndAlso CType(SearchEngine, StaffTrainingCalendarSearchEngine).CalendarSearchType = VendorTrainingMasterCalendarSearchType.ScheduledStaffTrainingEventSearch Then
                    RefreshActiveContextCalendarData()
                End If


                StaffTrainingEventDetailsVisible = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' ReturnToDataContext is expected to be a ManageStaffTraining page. Its trainings are
    ''' refreshed before the navigation event is published, so it opens with current data.
    ''' </summary>
    Private Sub OnReturnToViewCommand(ByVal [Param] As Object)
        If ActiveTaskContext.ReturnToViewName IsNot Nothing AndAlso ActiveTaskContext.ReturnToDataContext IsNot String.Empty Then
            Dim manageStaffTrainingPage = TryCast(ActiveTaskContext.ReturnToDataContext, ManageStaffTraining)
            manageStaffTrainingPage.RefreshAllUserTrainings()
            Dim navigationManagerEvent As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            Dim NMPayload As New NavMgrNavigationPayload With {.View = ActiveTaskContext.ReturnToViewName, .ViewModel = manageStaffTrainingPage}
            navigationManagerEvent.Publish(NMPayload)
        End If
    End Sub

    ''' <summary>
    ''' Only selected events of type Meeting are cancelled. If the selection holds none, no prompt
    ''' appears. An empty selection shows the at-least-one-event message instead. The ID list
    ''' travels as the message box parameter to OnCancelStaffEventConfirm.
    ''' </summary>
    Private Sub OnCancelStaffEvent(ByVal Value As Object)
        ClearValidationErrors("CancelStaffEvent")
        If SelectedEvents IsNot Nothing AndAlso SelectedEvents.Count > 0 Then
            ' Build the Prompt of which event will be canceled!
            Dim _SelectedMeetingId = SelectedEvents.Where(Function(_Cond) _Cond.EventType = CalendarEventType.Meeting).ToList()
            Dim _SelectedEventIds As List(Of Integer) = New List(Of Integer)
            _SelectedEventIds = (From _Event As ICalendarEvent In SelectedEvents
                                 Where _Event.EventType = CalendarEventType.Meeting
                                 Select _Event.ID).ToList
            If _SelectedEventIds.Count > 0 Then
                ShowMessageBox(StringTable.Appointment.Scheduling.StaffTrainingEvent.ValidationErrorMessages.CancelStaffTrainingEventsConfirmation,
                               StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.ConfirmationTitle,
                               MessageBoxButton.YesNo,
                               MessageBoxImage.Information, _SelectedEventIds, AddressOf OnCancelStaffEventConfirm, False, False)
            End If
        Else
            ShowMessageBox(StringTable.Appointment.Scheduling.StaffTrainingEvent.ValidationErrorMessages.MinStaffTrainingEventRequired,
                           StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.InformationTitle,
                           MessageBoxButton.OK,
                           MessageBoxImage.Exclamation, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Yes cancels the passed IDs. On success it posts a status message, clears the desired
    ''' selection and refreshes the calendar so the cancelled events disappear. On failure it shows
    ''' an error. No only clears the desired selection.
    ''' </summary>
    Private Sub OnCancelStaffEventConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Dim _CancelResult As Boolean = False
            _CancelResult = AppointmentModule.CancelStaffEvents(CType(e.PassedParameter, List(Of Integer)))
            If _CancelResult = True Then
                PostStatusMessage(StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.TrainingEventCancelled, StatusMessageTypeEnum.Informational)
                DesiredSelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)
                RefreshCalendarData()
            Else
                ShowMessageBox(StringTable.Appointment.Scheduling.StaffTrainingEvent.ValidationErrorMessages.UnknownError,
                               StringTable.Appointment.Scheduling.StaffTrainingEvent.InformationMessages.ErrorTitle,
                               MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            End If
        Else
            DesiredSelectedEvents = New ThreadSafeObservableCollection(Of ICalendarEvent)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Searches through ResultSet directly, bypassing DoSearch and OnSearch, so
    ''' ShowSearchResultCount keeps its previous value. It also overwrites the shared criteria
    ''' field.
    ''' </summary>
    Private Sub OnSearchWithNoSearchCompleteMessage()
        m_CalendarSearchCriteria = CType(Me.ActiveTaskContext.SearchCriteria, MasterCalendarSearchCriteria)
        Me.ResultSet.SearchCriteria = m_CalendarSearchCriteria
        Me.ResultSet.Search(Me.ResultSet.SearchCriteria)
    End Sub

    ''' <summary>
    ''' Shared across instances. Nothing counts as True in NodeListChanged, and the flag is set to
    ''' False once the current view model has handled a node list.
    ''' </summary>
    Public Shared Property InitializeNodeList As Boolean?

    ''' <summary>
    ''' Decides which group nodes are visible after the node list changes. Scheduled vendor and
    ''' staff criteria always reset every node first, and default searches reset only while
    ''' InitializeNodeList is True. With InitializeNodeList False, a default search keeps its
    ''' earlier choices. Only the first group in the criteria is used. When the staff criteria have
    ''' no groups, the user's location context picks the node. SingleOrDefault throws if two nodes
    ''' match.
    ''' </summary>
    Private Sub VendorTrainingMasterCalendarVM_NodeListChanged() Handles Me.NodeListChanged
        If FilteredResult.NodeList IsNot Nothing AndAlso FilteredResult.NodeList.Count > 0 Then

            If (TypeOf Me.SearchCriteria Is ScheduledVendorTrainingEventSearchCriteria OrElse TypeOf Me.SearchCriteria Is ScheduledStaffTrainingEventSearchCriteria) OrElse
               (If(InitializeNodeList, True) = True) Then
                ' When we combine DefaultVendorTrainingSearch and ScheduledVendorTrainingSearch then need a way to mark ShowNode as a false
                ' The following code is to make sure that when user clicks on Default Cal from Scheduled Cal, default cal does not retain it's previous group selections.
                ' But when Default Cal kicks off the search then it will show it's last filter panel selection
                For Each _Node As Node In FilteredResult.NodeList
                    _Node.ShowNode = False
                Next
            End If

            If TypeOf Me.SearchCriteria Is ScheduledVendorTrainingEventSearchCriteria Then
                If (Me.SearchCriteria.Groups IsNot Nothing AndAlso Me.SearchCriteria.Groups.Count > 0) Then
                    If (Me.SearchCriteria.Groups(0).GroupType = CalendarGroupType.StateAgency) Then
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.StateAgency AndAlso Node.Group.ID = Me.SearchCriteria.Groups(0).ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    Else
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.LocalAgency AndAlso Node.Group.ID = Me.SearchCriteria.Groups(0).ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    End If
                End If
            ElseIf TypeOf Me.SearchCriteria Is ScheduledStaffTrainingEventSearchCriteria Then
                If (Me.SearchCriteria.Groups IsNot Nothing AndAlso Me.SearchCriteria.Groups.Count > 0) Then
                    If (Me.SearchCriteria.Groups(0).GroupType = CalendarGroupType.StateAgency) Then
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.StateAgency AndAlso Node.Group.ID = Me.SearchCriteria.Groups(0).ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    Else
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.LocalAgency AndAlso Node.Group.ID = Me.SearchCriteria.Groups(0).ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    End If
                Else
                    If (AppUser.LocationContext = LocationContext.StateAgency) Then
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.StateAgency AndAlso Node.Group.ID = AppUser.SelectedStateAgency.ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    ElseIf (AppUser.LocationContext = LocationContext.LocalAgency) Then
                        ' For local agency and clinic users, the staff search looks for
                        ' StaffTraining-type nodes with the agency or clinic ID. The default
                        ' search looks for the LocalAgency node.
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.StaffTraining AndAlso Node.Group.ID = AppUser.SelectedLocalAgency.ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    ElseIf (AppUser.LocationContext = LocationContext.Clinic) Then
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.StaffTraining AndAlso Node.Group.ID = AppUser.SelectedClinicLocation.ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    Else
                        FilteredResult.NodeList(0).ShowNode = True
                    End If
                End If
            ElseIf If(InitializeNodeList, True) = True Then
                Select Case AppUser.LocationContext
                    Case LocationContext.StateAgency
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.StateAgency AndAlso Node.Group.ID = AppUser.SelectedStateAgency.ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    Case LocationContext.LocalAgency, LocationContext.Clinic
                        Dim _Node As Node = FilteredResult.NodeList.SingleOrDefault(Function(Node) Node.Group.GroupType = CalendarGroupType.LocalAgency AndAlso Node.Group.ID = AppUser.SelectedLocalAgency.ID)
                        If (_Node IsNot Nothing) Then _Node.ShowNode = True
                    Case Else
                        FilteredResult.NodeList(0).ShowNode = True
                End Select
            End If

            ' Only the view model currently shown clears the shared flag, so an instance updating
            ' in the background does not use it up.
            If NavigationManager.CurrentViewModel Is Me Then
                InitializeNodeList = False
            End If
        End If
    End Sub

#Region "Load Active Context"

    ''' <summary>
    ''' Removes each subscription before adding it, so repeated page loads leave one handler per
    ''' event rather than stacking duplicates.
    ''' </summary>
    Protected Sub PageLoaded() Handles MyBase.PageLoaded
        EventAggregatorservice.EventService.GetEvent(Of CalendarSearchEngineBase.SearchCompleted)().Unsubscribe(AddressOf OnSearchCompleted)
        EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of VendorCalendarTaskContext).UpdateErrorSummary)().Unsubscribe(AddressOf OnUpdateErrorSummary)

        EventAggregatorservice.EventService.GetEvent(Of CalendarSearchEngineBase.SearchCompleted)().Subscribe(AddressOf OnSearchCompleted)
        EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of VendorCalendarTaskContext).UpdateErrorSummary)().Subscribe(AddressOf OnUpdateErrorSummary)
    End Sub

#End Region

#Region "Search window"

    ''' <summary>
    ''' The date selected on the calendar (the active task context's), Nothing when none is.
    ''' </summary>
    Private ReadOnly Property m_SelectedDate As Date?
        Get
            Return SelectedDate
        End Get
    End Property

    ''' <summary>
    ''' The calendar data of the last search of the active task context.
    ''' </summary>
    Private ReadOnly Property SearchCriteriaResult As SummaryDaySummary
        Get
            Return ResultSet.SearchCriteriaResult
        End Get
    End Property

    ''' <summary>
    ''' The first day the calendar shows: the selected day in day view, the first day of its week
    ''' in week view, else the first day of its month. Today stands in for no selected date.
    ''' </summary>
    Private Function GetSearchStartDate() As Date
        ' With no selected date, today anchors the window.
        Dim currentDate As Date = If(SelectedDate.HasValue, SelectedDate.Value.Date, TormevoDate.Today.Date)
        Select Case ViewMode
            Case CalendarViewMode.Day
                Return currentDate
            Case CalendarViewMode.Week
                Dim firstDay As DayOfWeek = If(FirstDayOfWeek.HasValue, FirstDayOfWeek.Value, DayOfWeek.Sunday)
                ' Adding 7 keeps the dividend non-negative before Mod, because VB's Mod keeps the
                ' sign of a negative operand. For example, with Monday first and a Sunday date, (7
                ' + 0 - 1) Mod 7 = 6, so the window starts six days earlier, on Monday.
                Return currentDate.AddDays(-((7 + currentDate.DayOfWeek - firstDay) Mod 7))
            Case Else
                Return New Date(currentDate.Year, currentDate.Month, 1)
        End Select
    End Function

    ''' <summary>
    ''' The last day the calendar shows for a window starting on StartDate: the same day in day
    ''' view, six days on in week view, else the last day of its month.
    ''' </summary>
    Private Function GetSearchStartEndDate(StartDate As Date) As Date
        Select Case ViewMode
            Case CalendarViewMode.Day
                Return StartDate
            Case CalendarViewMode.Week
                Return StartDate.AddDays(6)
            Case Else
                ' For a start on the 1st of a 30-day month, the window ends on the 30th. Like the
                ' start, the end is at midnight.
                Return New Date(StartDate.Year, StartDate.Month, Date.DaysInMonth(StartDate.Year, StartDate.Month))
        End Select
    End Function

#End Region

End Class
