' Carries the state a calendar task passes between views: task name and description, date
' position, view modes, visibility flags, new events and where to return. Search engine, criteria
' and filter are not stored here but forwarded to the owned CalendarResultSetManager. Assigning
' CalendarTaskContextOptions copies its task text and view modes into this object in one step.
' GetActiveContext and SetActiveContext use CalendarActiveContextAttribute metadata on an options
' object to copy values between same-named properties. The first pulls values from the options
' into this context; the second pushes them back out.
Imports Tormevo.Framework

''' <summary>
''' None of these properties raise change notifications; views must re-read them after they change.
''' </summary>
Public MustInherit Class CalendarTaskContextBase
    Private m_EventID As Nullable(Of Integer)

    Public Property EventID As Nullable(Of Integer)
        Get
            Return m_EventID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_EventID = value
        End Set
    End Property

    Private m_TaskName As String
    Public Property TaskName As String
        Get
            Return m_TaskName
        End Get
        Set(ByVal value As String)
            m_TaskName = value
        End Set
    End Property

    Private m_TaskDescription As String
    Public Property TaskDescription As String
        Get
            Return m_TaskDescription
        End Get
        Set(ByVal value As String)
            m_TaskDescription = value
        End Set
    End Property

    ''' <summary>
    ''' A manager is created with every instance, so the forwarding properties below work from
    ''' construction on.
    ''' </summary>
    Private Property m_ResultSet As New CalendarResultSetManager
    Public Property ResultSet As CalendarResultSetManager
        Get
            Return m_ResultSet
        End Get
        Set(ByVal value As CalendarResultSetManager)
            m_ResultSet = value
        End Set
    End Property

    ''' <summary>
    ''' SearchEngine, SearchCriteria and Filter have no storage of their own: they read and write
    ''' through ResultSet, so ResultSet must not be Nothing when they are used, and replacing
    ''' ResultSet swaps all three at once.
    ''' </summary>
    Public Property SearchEngine As CalendarSearchEngineBase
        Get
            Return ResultSet.SearchEngine
        End Get
        Set(ByVal value As CalendarSearchEngineBase)
            ResultSet.SearchEngine = value
        End Set
    End Property

    Public Property SearchCriteria As CalendarSearchCriteriaBase
        Get
            Return ResultSet.SearchCriteria
        End Get
        Set(ByVal value As CalendarSearchCriteriaBase)
            ResultSet.SearchCriteria = value
        End Set
    End Property

    Public Property Filter As CalendarFilterBase
        Get
            Return ResultSet.Filter
        End Get
        Set(ByVal value As CalendarFilterBase)
            ResultSet.Filter = value
        End Set
    End Property

    Private m_FirstDayOfWeek As Nullable(Of DayOfWeek)
    Public Property FirstDayOfWeek As Nullable(Of DayOfWeek)
        Get
            Return m_FirstDayOfWeek
        End Get
        Set(ByVal value As Nullable(Of DayOfWeek))
            m_FirstDayOfWeek = value
        End Set
    End Property

    Private m_CurrentMonth As Nullable(Of Integer)
    Public Property CurrentMonth As Nullable(Of Integer)
        Get
            Return m_CurrentMonth
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_CurrentMonth = value
        End Set
    End Property

    Private m_CurrentYear As Nullable(Of Integer)
    Public Property CurrentYear As Nullable(Of Integer)
        Get
            Return m_CurrentYear
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_CurrentYear = value
        End Set
    End Property

    Private m_CurrentDay As Nullable(Of Integer)
    Public Property CurrentDay As Nullable(Of Integer)
        Get
            Return m_CurrentDay
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_CurrentDay = value
        End Set
    End Property

    Private m_SelectedDate As Nullable(Of Date)
    Public Property SelectedDate As Nullable(Of Date)
        Get
            Return m_SelectedDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_SelectedDate = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so callers can add events without assigning it first; the setter
    ''' can still replace it with Nothing.
    ''' </summary>
    Private m_InputCalendarEvents As New List(Of CalendarEvent)
    Public Property NewCalendarEvents As List(Of CalendarEvent)
        Get
            Return m_InputCalendarEvents
        End Get
        Set(ByVal value As List(Of CalendarEvent))
            m_InputCalendarEvents = value
        End Set
    End Property

    Private m_ReturnToViewName As String
    Public Property ReturnToViewName As String
        Get
            Return m_ReturnToViewName
        End Get
        Set(ByVal value As String)
            m_ReturnToViewName = value
        End Set
    End Property

    ''' <summary>
    ''' Paired with ReturnToViewName to identify the view, and its data context, to go back to when
    ''' the task ends.
    ''' </summary>
    Private m_returnToDataContext As ViewModelBase = Nothing
    Public Property ReturnToDataContext As ViewModelBase
        Get
            Return m_returnToDataContext
        End Get
        Set(ByVal value As ViewModelBase)
            m_returnToDataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Both visibility flags start True, so appointments and events are shown unless a caller turns
    ''' them off.
    ''' </summary>
    Private m_AppointmentsVisible As Boolean = True
    Public Property AppointmentsVisible As Boolean
        Get
            Return m_AppointmentsVisible
        End Get
        Set(ByVal value As Boolean)
            m_AppointmentsVisible = value
        End Set
    End Property

    Private m_EventsVisible As Boolean = True
    Public Property EventsVisible As Boolean
        Get
            Return m_EventsVisible
        End Get
        Set(ByVal value As Boolean)
            m_EventsVisible = value
        End Set
    End Property

    Private m_CalendarContextOptions As CalendarTaskContextOptions
    ''' <summary>
    ''' Used to pass calendar options via control menu options
    ''' </summary>
    Public Property CalendarTaskContextOptions As CalendarTaskContextOptions
        Get
            Return m_CalendarContextOptions
        End Get
        Set(ByVal value As CalendarTaskContextOptions)
            ' The options object is stored even when it is Nothing, in which case the early return
            ' leaves every previously copied value unchanged.
            m_CalendarContextOptions = value
            If value Is Nothing Then Return

            ' The ten values are copied once, at assignment; changing the options object later
            ' does not update this context until it is assigned again. EventID, dates, visibility
            ' flags and the result set are not touched.
            Me.TaskName = Me.CalendarTaskContextOptions.TaskName
            Me.TaskDescription = Me.CalendarTaskContextOptions.TaskDescription
            Me.ViewMode = Me.CalendarTaskContextOptions.ViewMode
            Me.DayViewMode = Me.CalendarTaskContextOptions.DayViewMode
            Me.MonthViewMode = Me.CalendarTaskContextOptions.MonthViewMode
            Me.YearViewMode = Me.CalendarTaskContextOptions.YearViewMode
            Me.DataGridViewMode = Me.CalendarTaskContextOptions.DataGridViewMode
            Me.SideBarViewMode = Me.CalendarTaskContextOptions.SideBarViewMode
            Me.SearchPanelViewMode = Me.CalendarTaskContextOptions.SearchPanelViewMode
            Me.ApplyTemplateModes = Me.CalendarTaskContextOptions.ApplyTemplateModes

        End Set
    End Property

    ''' <summary>
    ''' Defaults to month view; the other mode fields below start at their enum type's default value
    ''' until set directly or through CalendarTaskContextOptions.
    ''' </summary>
    Private m_ViewMode As CalendarViewMode = CalendarViewMode.Month
    Public Property ViewMode As CalendarViewMode
        Get
            Return m_ViewMode
        End Get
        Set(ByVal value As CalendarViewMode)
            m_ViewMode = value
        End Set
    End Property

    Private m_DayViewMode As CalendarOptions.DayViewModes
    Public Property DayViewMode As CalendarOptions.DayViewModes
        Get
            Return m_DayViewMode
        End Get
        Set(ByVal value As CalendarOptions.DayViewModes)
            m_DayViewMode = value
        End Set
    End Property

    Private m_MonthViewMode As CalendarOptions.MonthViewModes
    Public Property MonthViewMode As CalendarOptions.MonthViewModes
        Get
            Return m_MonthViewMode
        End Get
        Set(ByVal value As CalendarOptions.MonthViewModes)
            m_MonthViewMode = value
        End Set
    End Property

    Private m_YearViewMode As CalendarOptions.YearViewModes
    Public Property YearViewMode As CalendarOptions.YearViewModes
        Get
            Return m_YearViewMode
        End Get
        Set(ByVal value As CalendarOptions.YearViewModes)
            m_YearViewMode = value
        End Set
    End Property

    Private m_DataGridViewMode As CalendarOptions.DataGridViewModes
    Public Property DataGridViewMode As CalendarOptions.DataGridViewModes
        Get
            Return m_DataGridViewMode
        End Get
        Set(ByVal value As CalendarOptions.DataGridViewModes)
            m_DataGridViewMode = value
        End Set
    End Property

    Private m_SideBarViewMode As CalendarOptions.SideBarViewModes
    Public Property SideBarViewMode As CalendarOptions.SideBarViewModes
        Get
            Return m_SideBarViewMode
        End Get
        Set(ByVal value As CalendarOptions.SideBarViewModes)
            m_SideBarViewMode = value
        End Set
    End Property

    Private m_SearchPanelViewMode As CalendarOptions.SearchPanelViewModes
    Public Property SearchPanelViewMode As CalendarOptions.SearchPanelViewModes
        Get
            Return m_SearchPanelViewMode
        End Get
        Set(ByVal value As CalendarOptions.SearchPanelViewModes)
            m_SearchPanelViewMode = value
        End Set
    End Property

    Private m_ApplyTemplateModes As CalendarOptions.ApplyTemplateModes
    Public Property ApplyTemplateModes As CalendarOptions.ApplyTemplateModes
        Get
            Return m_ApplyTemplateModes
        End Get
        Set(ByVal value As CalendarOptions.ApplyTemplateModes)
            m_ApplyTemplateModes = value
        End Set
    End Property


    ''' <summary>
    ''' Used to get the current calendar options from the <see cref="CalendarOptionsBase">CalendarOptions</see>
    ''' that is bound as the DataContext to a Calendar View and send them to the Calendar Task Context Object 
    ''' that is bound as the DataContext to the CalendarTaskContextView for persistence.  
    ''' </summary>
    ''' <param name="Source">The <see cref="CalendarOptionsBase">CalendarOptions</see> object </param>
    ''' <remarks>We are using reflection by being aware of a key Attribute name "CalendarActiveContextAttribute", and a 
    ''' "Name" property that is set on that attribute. The "Name" property tells us which 2 properties we are dealing with.
    ''' The "Name" represents a property name that is common to both the <see cref="CalendarOptionsBase">CalendarOptions</see>
    ''' object, and the Calendar Task Context Object. 
    ''' </remarks>
    Public Sub GetActiveContext(Source As Object)

        ' Visits each Source property that carries CalendarActiveContextAttribute. The attribute's
        ' Name says which property on this context receives the value, so the two names need not
        ' match.
        For Each ContextProperyInfo In Reflection.FindProperties(Source.GetType, GetType(CalendarActiveContextAttribute))

            ' The property is looked up again by name to read its attributes;
            ' GetCustomAttributes(True) also returns attributes inherited from base declarations.
            ' A property with several such attributes copies its one value into several context
            ' properties.
            For Each ContextAttribute As CalendarActiveContextAttribute In Reflection.FindProperty(Source.GetType, ContextProperyInfo.Name).GetCustomAttributes(True).OfType(Of CalendarActiveContextAttribute)
                ' Example: a Source property tagged with Name "ViewMode" has its current value
                ' written to Me.ViewMode. Each Name must match a writable property of this context
                ' type whose type accepts the source value, or SetValue fails.
                Reflection.FindProperty(Me.GetType, ContextAttribute.Name).SetValue(Me, ContextProperyInfo.GetValue(Source, Nothing), Nothing)
            Next

        Next

    End Sub
    ''' <summary>
    ''' Used to restore the settings passed in via the control menu options upon entry into the calendar  
    ''' </summary>
    ''' <param name="Source">The <see cref="CalendarOptionsBase">CalendarOptions</see> object </param>
    Public Sub SetActiveContext(Source As Object)

        ' Same attribute discovery as GetActiveContext, but the copy runs the other way, from this
        ' context into Source.
        For Each ContextProperyInfo In Reflection.FindProperties(Source.GetType, GetType(CalendarActiveContextAttribute))

            ' When one Source property carries several attributes, each one overwrites the last,
            ' so the attribute enumerated last decides the final value.
            For Each ContextAttribute As CalendarActiveContextAttribute In Reflection.FindProperty(Source.GetType, ContextProperyInfo.Name).GetCustomAttributes(True).OfType(Of CalendarActiveContextAttribute)
                ' Reads the context property named by the attribute and writes it into the tagged
                ' Source property, which must be writable and of a compatible type.
                ContextProperyInfo.SetValue(Source, Reflection.FindProperty(Me.GetType, ContextAttribute.Name).GetValue(Me, Nothing), Nothing)
            Next

        Next

    End Sub


End Class
