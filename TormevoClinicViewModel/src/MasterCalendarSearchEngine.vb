Imports Tormevo.Clinic.Model
Imports Tormevo.Framework.ViewModel.Base

''' <summary>
''' ScheduledStaffEventSearchCriteria adds Title of the event.
''' </summary>
Public Class ScheduledStaffEventSearchCriteria
    Inherits MasterCalendarSearchCriteria

    ''' <summary>
    ''' Nullable, so Nothing can be told apart from an ID of zero.
    ''' </summary>
    Public Property StateAgencyID As Integer?
    Public Property LocalAgencyID As Integer?
    Public Property ClinicID As Integer?
    ''' <summary>
    ''' Title of the event.
    ''' </summary>
    Public Property Title As String
    Public Property IsTitleExact As Boolean

End Class

Public Class MasterCalendarSearchEngine
    Inherits CalendarSearchEngineBase

    Private m_CalendarSearchCriteria As CalendarSearchCriteriaBase

    ''' <summary>
    ''' Search never reads this property; it only holds whatever criteria the caller assigns.
    ''' </summary>
    Public Property CalendarSearchCriteria As CalendarSearchCriteriaBase
        Get
            Return m_CalendarSearchCriteria
        End Get
        Set(value As CalendarSearchCriteriaBase)
            m_CalendarSearchCriteria = value
        End Set
    End Property

    ''' <summary>
    ''' Always returns Nothing for any criteria, including this class's CalendarSearchCriteria, so
    ''' callers must handle a Nothing summary rather than an empty one.
    ''' </summary>
    Public Overrides Function Search(Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary
        ' Not implemented in this class.
        Return Nothing

    End Function

End Class

''' <summary>
''' MasterCalendarSearchCriteria is a marker class for creating the module name specialized 
''' CalendarSearchCriteria class.
''' </summary>
Public Class MasterCalendarSearchCriteria
    Inherits CalendarSearchCriteriaBase

End Class

''' <summary>
''' MasterCalendarFilter is a marker class for creating the module name specialized CalendarFilterBase class.
''' </summary>
Public Class MasterCalendarFilter
    Inherits CalendarFilterBase

    Protected Overrides Sub InitializeFilters()
        ' The base filters are set up first, and then this one filter is switched on on top of
        ' them.
        MyBase.InitializeFilters()

        ' On the calendar, EventSubtypeX with StaffScheduleData of MNAV is 
        ' shown as a "Available X" time slot.
        ' By their nature these all-day events mask out the availability of 
        ' induvidual time slots. So for some users we need to hide these available time slots
        ' by default. There is a menu option to turn the filter off to allow the all-day
        ' events to be viewed if need be.
        Me.FilterByAvailableTimeSlotEventSubType.IsActive = True
    End Sub

End Class
