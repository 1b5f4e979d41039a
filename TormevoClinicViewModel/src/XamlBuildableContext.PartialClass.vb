' Holds one calendar task's configuration: its view modes, search panel, template mode, search
' engine and criteria types, and filter class name. The properties are plain and raise no events,
' so instances can be declared in a XAML resource dictionary and read by CalendarTaskEngine.
' GetActiveContext and SetActiveContext copy state between these options and another object by
' reflection, working in opposite directions. Both use the other object's properties that carry
' CalendarActiveContextAttribute.
Imports System.Reflection

Public Class CalendarTaskContextOptions

    ''' <summary>
    ''' Nullable, so "no event" stays distinct from an event ID of 0.
    ''' </summary>
    Private m_EventID As Nullable(Of Integer)
    Public Property EventID As Nullable(Of Integer)
        Get
            Return m_EventID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_EventID = value
        End Set
    End Property

#Region "Task Definitions"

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
    ''' The view mode defaults to Month. Every other enum option defaults to its first member. For
    ''' example, SearchPanelViewMode is ShowNone and SearchEngineType is MasterCalendarSearchEngine
    ''' unless the XAML sets them.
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
    ''' CalendarTaskEngine converts this member's name into a class name, so each member used here
    ''' needs a matching class in the assembly's root namespace.
    ''' </summary>
    Private m_SearchEngineType As CalendarOptions.SearchEngines
    Public Property SearchEngineType As CalendarOptions.SearchEngines
        Get
            Return m_SearchEngineType
        End Get
        Set(ByVal value As CalendarOptions.SearchEngines)
            m_SearchEngineType = value
        End Set
    End Property

    Private m_SearchCriteriaType As CalendarOptions.SearchCriterias
    Public Property SearchCriteriaType As CalendarOptions.SearchCriterias
        Get
            Return m_SearchCriteriaType
        End Get
        Set(ByVal value As CalendarOptions.SearchCriterias)
            m_SearchCriteriaType = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string rather than an enum, and passed straight to
    ''' CalendarTaskEngine.CreateFilter. Nothing or an empty string leaves the task without a
    ''' filter.
    ''' </summary>
    Private m_FilterEngineType As String
    Public Property FilterEngineType As String
        Get
            Return m_FilterEngineType
        End Get
        Set(ByVal value As String)
            m_FilterEngineType = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Copies values from Source into this object. Properties are matched by name, so each
    ''' attributed property on Source needs a same-named property of a compatible type here. The
    ''' inner loop runs once per attribute instance, so a property carrying the attribute more than
    ''' once is copied that many times, each time with the same value.
    ''' </summary>
    Public Sub GetActiveContext(ByVal Source As Object)
        For Each prop As PropertyInfo In Tormevo.Framework.Reflection.FindProperties(Source.GetType, GetType(CalendarActiveContextAttribute))
            For Each customAttribute As CalendarActiveContextAttribute In Tormevo.Framework.Reflection.FindProperty(Source.GetType, prop.Name).GetCustomAttributes(True).OfType(Of CalendarActiveContextAttribute)()
                Tormevo.Framework.Reflection.FindProperty(Me.GetType, prop.Name).SetValue(Me, prop.GetValue(Source, Nothing), Nothing)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reverses GetActiveContext, writing this object's values back onto Source. The set of
    ''' properties is still chosen by the attributes on Source, and those properties must be
    ''' writable.
    ''' </summary>
    Public Sub SetActiveContext(ByVal Source As Object)
        For Each prop As PropertyInfo In Tormevo.Framework.Reflection.FindProperties(Source.GetType, GetType(CalendarActiveContextAttribute))
            For Each customAttribute As CalendarActiveContextAttribute In Tormevo.Framework.Reflection.FindProperty(Source.GetType, prop.Name).GetCustomAttributes(True).OfType(Of CalendarActiveContextAttribute)()
                prop.SetValue(Source, Tormevo.Framework.Reflection.FindProperty(Me.GetType, prop.Name).GetValue(Me, Nothing), Nothing)
            Next
        Next
    End Sub

End Class
