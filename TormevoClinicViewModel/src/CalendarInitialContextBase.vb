''' <summary>
''' Holds the starting state a calendar view opens with: what to search and filter, which period and
''' date to show, and which kinds of entries are visible. Nullable members stay Nothing until a
''' caller sets them, so a consumer can tell an unspecified value apart from a real one. Only
''' setting Mode has a side effect; every other property simply stores its value. The class cannot
''' be created itself, so derived classes supply the concrete context.
''' </summary>
Public MustInherit Class CalendarInitialContextBase
    Inherits System.Object

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region '"Constructor"

#Region "Properties"
    ''' <summary>
    ''' Setting Mode to Nothing still triggers the UpdateMode call, and no check compares the new
    ''' value with the old one, so assigning the same mode twice notifies twice.
    ''' </summary>
    Public Property Mode As CalendarVisualModes.Modes?
        Get
            Return m_Mode
        End Get
        Set(ByVal value As CalendarVisualModes.Modes?)
            m_Mode = value
            ' The field is assigned before the shared CalendarVisualModes instance is told, and
            ' the whole context is passed rather than the value, so anything UpdateMode reads back
            ' through Mode already sees the new value.
            CalendarVisualModes.Instance.UpdateMode(Me)
        End Set
    End Property
    Private m_Mode As CalendarVisualModes.Modes?

    Public Property SearchEngine As CalendarSearchEngineBase
        Get
            Return m_SearchEngine
        End Get
        Set(ByVal value As CalendarSearchEngineBase)
            m_SearchEngine = value
        End Set
    End Property
    Private m_SearchEngine As CalendarSearchEngineBase

    Public Property SearchCriteria As CalendarSearchCriteriaBase
        Get
            Return m_SearchCriteria
        End Get
        Set(ByVal value As CalendarSearchCriteriaBase)
            m_SearchCriteria = value
        End Set
    End Property
    Private m_SearchCriteria As CalendarSearchCriteriaBase

    Public Property Filter As CalendarFilterBase
        Get
            Return m_Filter
        End Get
        Set(ByVal value As CalendarFilterBase)
            m_Filter = value
        End Set
    End Property
    Private m_Filter As CalendarFilterBase

    Public Property EventID As Integer?
        Get
            Return m_EventID
        End Get
        Set(ByVal value As Integer?)
            m_EventID = value
        End Set
    End Property
    Private m_EventID As Integer?

    Public Property FirstDayOfWeek As DayOfWeek?
        Get
            Return m_FirstDayOfWeek
        End Get
        Set(ByVal value As DayOfWeek?)
            m_FirstDayOfWeek = value
        End Set
    End Property
    Private m_FirstDayOfWeek As DayOfWeek?

    Public Property CurrentMonth As Integer?
        Get
            Return m_CurrentMonth
        End Get
        Set(ByVal value As Integer?)
            m_CurrentMonth = value
        End Set
    End Property
    Private m_CurrentMonth As Integer?

    Public Property CurrentYear As Integer?
        Get
            Return m_CurrentYear
        End Get
        Set(ByVal value As Integer?)
            m_CurrentYear = value
        End Set
    End Property
    Private m_CurrentYear As Integer?

    Public Property ViewMode As CalendarViewMode
        Get
            Return m_ViewMode
        End Get
        Set(ByVal value As CalendarViewMode)
            m_ViewMode = value
        End Set
    End Property
    ''' <summary>
    ''' Month view is the default, so a context that never sets ViewMode opens in month view.
    ''' </summary>
    Private m_ViewMode As CalendarViewMode = CalendarViewMode.Month

    Public Property AppointmentsVisible As Boolean
        Get
            Return m_AppointmentsVisible
        End Get
        Set(ByVal value As Boolean)
            m_AppointmentsVisible = value
        End Set
    End Property
    ''' <summary>
    ''' Appointments start visible, as events do below, so a caller has to hide either kind
    ''' explicitly.
    ''' </summary>
    Private m_AppointmentsVisible As Boolean = True

    Public Property EventsVisible As Boolean
        Get
            Return m_EventsVisible
        End Get
        Set(ByVal value As Boolean)
            m_EventsVisible = value
        End Set
    End Property
    Private m_EventsVisible As Boolean = True

    Public Property SelectedDate As DateTime?
        Get
            Return m_SelectedDate
        End Get
        Set(ByVal value As DateTime?)
            m_SelectedDate = value
        End Set
    End Property
    Private m_SelectedDate As DateTime?
#End Region '"Properties"

End Class
