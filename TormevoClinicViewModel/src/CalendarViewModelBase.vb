''' <summary>
''' Base of the calendar screens (clinic master calendar, staff events, vendor training, apply
''' templates). It holds the active task context, whose result set carries the search engine,
''' criteria, filter and results, and the calendar state that views bind to: view mode, selected
''' date, current month and year, the selected events and the node list. The navigation commands
''' call Overridable handlers that the screens override.
''' </summary>
''' <typeparam name="T">The kind of task context the screen works with.</typeparam>
Public MustInherit Class CalendarViewModelBase(Of T As CalendarTaskContextBase)
    Inherits ViewModelBase

#Region "Variables"
    Private m_ActiveTaskContext As T
    ''' <summary>
    ''' The date a screen wants selected once the next search completes.
    ''' </summary>
    Protected m_DesiredSelectedDate As Date?
    Protected m_NodeList As Framework.ThreadSafeObservableCollection(Of Node)
    Protected m_CalendarDays As Framework.ThreadSafeObservableCollection(Of IResourceDay)
    Private m_DisplayTime As TimeSpan
    Private m_IsSearchPanelExpanded As Boolean
    Private WithEvents m_SelectedEvents As New Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
    Private m_SelectedAvailableEvents As New Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
    Private m_DesiredSelectedEvents As Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
#End Region

#Region "Constructors"
    Protected Sub New()
    End Sub

    Protected Sub New(TaskContext As T)
        m_ActiveTaskContext = TaskContext
    End Sub
#End Region

#Region "Task context"
    Public Property ActiveTaskContext As T
        Get
            Return m_ActiveTaskContext
        End Get
        Set(value As T)
            m_ActiveTaskContext = value
            RaisePropertyChanged("ActiveTaskContext")
        End Set
    End Property

    Public ReadOnly Property ResultSet As CalendarResultSetManager
        Get
            Return m_ActiveTaskContext.ResultSet
        End Get
    End Property

    Public Property SearchEngine As CalendarSearchEngineBase
        Get
            Return m_ActiveTaskContext.SearchEngine
        End Get
        Set(value As CalendarSearchEngineBase)
            m_ActiveTaskContext.SearchEngine = value
            RaisePropertyChanged("SearchEngine")
        End Set
    End Property

    Public Property SearchCriteria As CalendarSearchCriteriaBase
        Get
            Return m_ActiveTaskContext.SearchCriteria
        End Get
        Set(value As CalendarSearchCriteriaBase)
            m_ActiveTaskContext.SearchCriteria = value
            RaisePropertyChanged("SearchCriteria")
        End Set
    End Property

    Public Property Filter As CalendarFilterBase
        Get
            Return m_ActiveTaskContext.Filter
        End Get
        Set(value As CalendarFilterBase)
            m_ActiveTaskContext.Filter = value
            RaisePropertyChanged("Filter")
        End Set
    End Property

    Public ReadOnly Property FilteredResult As SummaryDaySummary
        Get
            Return ResultSet.FilteredResult
        End Get
    End Property

    ''' <summary>
    ''' Makes TaskContext the active one and tells the views that everything it carries changed.
    ''' </summary>
    Protected Sub LoadActiveContext(TaskContext As CalendarTaskContextBase)
        m_ActiveTaskContext = DirectCast(TaskContext, T)
        RaisePropertyChanged("ActiveTaskContext", "ResultSet", "SearchEngine", "SearchCriteria", "Filter", "FilteredResult",
                             "ViewMode", "SearchPanelViewMode", "SelectedDate", "CurrentMonth", "CurrentYear", "FirstDayOfWeek")
    End Sub

    ''' <summary>
    ''' Copies the active context into Target (a restoration point): its result set (engine,
    ''' criteria, filter), view modes and dates.
    ''' </summary>
    Protected Sub SaveActiveContext(Target As CalendarTaskContextBase)
        Target.ResultSet = m_ActiveTaskContext.ResultSet
        Target.CalendarTaskContextOptions = m_ActiveTaskContext.CalendarTaskContextOptions
        Target.ViewMode = m_ActiveTaskContext.ViewMode
        Target.SearchPanelViewMode = m_ActiveTaskContext.SearchPanelViewMode
        Target.FirstDayOfWeek = m_ActiveTaskContext.FirstDayOfWeek
        Target.SelectedDate = m_ActiveTaskContext.SelectedDate
        Target.CurrentMonth = m_ActiveTaskContext.CurrentMonth
        Target.CurrentYear = m_ActiveTaskContext.CurrentYear
        Target.CurrentDay = m_ActiveTaskContext.CurrentDay
    End Sub

    ''' <summary>
    ''' Stores into the active context the properties of Source marked with
    ''' CalendarActiveContextAttribute.
    ''' </summary>
    Protected Sub SaveActiveContext(Source As Object)
        m_ActiveTaskContext.GetActiveContext(Source)
    End Sub

    ''' <summary>
    ''' Called when the screen is shown again; refreshes what the views show of the context.
    ''' </summary>
    Protected Overridable Sub ReInitialize()
        LoadActiveContext(m_ActiveTaskContext)
    End Sub
#End Region

#Region "Calendar state"
    Public Property ViewMode As CalendarViewMode
        Get
            Return m_ActiveTaskContext.ViewMode
        End Get
        Set(value As CalendarViewMode)
            m_ActiveTaskContext.ViewMode = value
            RaisePropertyChanged("ViewMode")
        End Set
    End Property

    Public Property SearchPanelViewMode As CalendarOptions.SearchPanelViewModes
        Get
            Return m_ActiveTaskContext.SearchPanelViewMode
        End Get
        Set(value As CalendarOptions.SearchPanelViewModes)
            m_ActiveTaskContext.SearchPanelViewMode = value
            RaisePropertyChanged("SearchPanelViewMode")
        End Set
    End Property

    Public Property FirstDayOfWeek As DayOfWeek?
        Get
            Return m_ActiveTaskContext.FirstDayOfWeek
        End Get
        Set(value As DayOfWeek?)
            m_ActiveTaskContext.FirstDayOfWeek = value
            RaisePropertyChanged("FirstDayOfWeek")
        End Set
    End Property

    Public Property SelectedDate As Date?
        Get
            Return m_ActiveTaskContext.SelectedDate
        End Get
        Set(value As Date?)
            m_ActiveTaskContext.SelectedDate = value
            RaisePropertyChanged("SelectedDate")
        End Set
    End Property

    Public Property CurrentMonth As Integer?
        Get
            Return m_ActiveTaskContext.CurrentMonth
        End Get
        Set(value As Integer?)
            m_ActiveTaskContext.CurrentMonth = value
            RaisePropertyChanged("CurrentMonth")
        End Set
    End Property

    Public Property CurrentYear As Integer?
        Get
            Return m_ActiveTaskContext.CurrentYear
        End Get
        Set(value As Integer?)
            m_ActiveTaskContext.CurrentYear = value
            RaisePropertyChanged("CurrentYear")
        End Set
    End Property

    ''' <summary>
    ''' Time of day the day view scrolls to.
    ''' </summary>
    Public Overridable Property DisplayTime As TimeSpan
        Get
            Return m_DisplayTime
        End Get
        Set(value As TimeSpan)
            m_DisplayTime = value
            RaisePropertyChanged("DisplayTime")
        End Set
    End Property

    Public Property IsSearchPanelExpanded As Boolean
        Get
            Return m_IsSearchPanelExpanded
        End Get
        Set(value As Boolean)
            m_IsSearchPanelExpanded = value
            RaisePropertyChanged("IsSearchPanelExpanded")
        End Set
    End Property

    Public Property SelectedEvents As Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return m_SelectedEvents
        End Get
        Set(value As Framework.ThreadSafeObservableCollection(Of ICalendarEvent))
            m_SelectedEvents = value
            RaisePropertyChanged("SelectedEvents")
        End Set
    End Property

    Public ReadOnly Property SelectedAvailableEvents As Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return m_SelectedAvailableEvents
        End Get
    End Property

    ''' <summary>
    ''' Events a screen wants selected once the next search completes.
    ''' </summary>
    Public Property DesiredSelectedEvents As Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return m_DesiredSelectedEvents
        End Get
        Set(value As Framework.ThreadSafeObservableCollection(Of ICalendarEvent))
            m_DesiredSelectedEvents = value
        End Set
    End Property

    Public Property NodeList As Framework.ThreadSafeObservableCollection(Of Node)
        Get
            Return m_NodeList
        End Get
        Set(value As Framework.ThreadSafeObservableCollection(Of Node))
            m_NodeList = value
            RaisePropertyChanged("NodeList")
            RaiseEvent NodeListChanged()
        End Set
    End Property

    Public Event NodeListChanged()

    Private Sub SelectedEvents_CollectionChanged(Sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles m_SelectedEvents.CollectionChanged
        OnSelectedEventsCollectionChanged(Sender, e)
    End Sub

    Protected Overridable Sub OnSelectedEventsCollectionChanged(Sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        RaisePropertyChanged("SelectedEvents")
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property PreviousCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPrevious)
        End Get
    End Property

    Public ReadOnly Property NextCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNext)
        End Get
    End Property

    Public ReadOnly Property HomeCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnHome)
        End Get
    End Property

    Public ReadOnly Property RefreshCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRefresh)
        End Get
    End Property

    Public ReadOnly Property MonthChangedCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMonthChanged)
        End Get
    End Property

    Public ReadOnly Property TimeSlotActivatedCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnTimeSlotActivated)
        End Get
    End Property

    Public ReadOnly Property SaveActiveContextCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveActiveContextCommand)
        End Get
    End Property

    Public ReadOnly Property LoadActiveContextCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnLoadActiveContextCommand)
        End Get
    End Property

    ''' <summary>
    ''' Runs the search with Param (the criteria) and then OnSearchCompleted with the filtered
    ''' result.
    ''' </summary>
    Protected Overridable Sub OnSearch(Param As Object)
        Dim Criteria = TryCast(Param, CalendarSearchCriteriaBase)
        If Criteria Is Nothing Then Return
        ResultSet.Search(Criteria)
        RaisePropertyChanged("FilteredResult")
        OnSearchCompleted(FilteredResult)
    End Sub

    Protected Overridable Sub OnSearchCompleted(Param As Object)
    End Sub

    Protected Overridable Sub OnPrevious(Value As Object)
    End Sub

    Protected Overridable Sub OnNext(Value As Object)
    End Sub

    Protected Overridable Sub OnHome(Value As Object)
    End Sub

    Protected Overridable Sub OnRefresh(Value As Object)
        OnSearch(SearchCriteria)
    End Sub

    Protected Overridable Sub OnMonthChanged(Param As Object)
    End Sub

    Protected Overridable Sub OnTimeSlotActivated(Param As Object)
    End Sub

    Protected Overridable Sub OnSaveActiveContextCommand(CommandParameter As Object)
        SaveActiveContext(Me)
    End Sub

    ''' <summary>
    ''' Makes the context passed in the active one and restores from it the properties of this
    ''' screen marked with CalendarActiveContextAttribute.
    ''' </summary>
    Protected Overridable Sub OnLoadActiveContextCommand(CommandParameter As Object)
        If TypeOf CommandParameter Is T Then
            LoadActiveContext(DirectCast(CommandParameter, T))
            m_ActiveTaskContext.SetActiveContext(Me)
        End If
    End Sub
#End Region

#Region "Error summary"
    ''' <summary>
    ''' Published (with True) by the search panels of a calendar screen after they add or clear a
    ''' validation error, so the screen's error summary, which includes the panels' errors, is
    ''' read again.
    ''' </summary>
    Public Class UpdateErrorSummary
        Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
    End Class

    ''' <summary>
    ''' Re-reads the error summary; an open summary closes once no errors are left.
    ''' </summary>
    Protected Overridable Sub OnUpdateErrorSummary(Value As Boolean)
        If ValidationErrors.Count = 0 AndAlso IsValidationErrorSummaryVisible Then IsValidationErrorSummaryVisible = False
        RaisePropertyChanged("ValidationErrorSummary", "ValidationErrors", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
    End Sub
#End Region

End Class
