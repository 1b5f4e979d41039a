' Defines the filter objects passed to the clinic master calendar search, plus one shared holder
' for the calendar's visible day range and slot length. The empty subclasses differ from one
' another only in their type. Only the availability, scheduled-appointment and
' NutritionEducationClass criteria add filter properties of their own. CalendarAvailableHours
' keeps its values as WPF dependency properties on a single lazily created instance, so bindings
' to that instance see changes.
Option Infer On

Imports System.Windows
Imports Tormevo.Model

#Region " Search Criteria "

Public Class ClinicMasterCalendarSearchCriteria
    Inherits MasterCalendarSearchCriteria

End Class

Public Class DefaultAppointmentSearchCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class AppointmentAndNutrionEducationClassCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class AppointmentAndStaffEventCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class AppointmentAndNutrionEducationClassAndStaffEventCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class NutrionEducationClassOnlyCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class NutrionEducationClassAndStaffEventCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class StaffEventOnlyCriteria
    Inherits ClinicMasterCalendarSearchCriteria

End Class

Public Class AppointmentAvailabilitySearchCriteria
    Inherits ClinicMasterCalendarSearchCriteria
    Public Property IsOverbookingAllowed As Boolean
    ''' <summary>
    ''' A plain Integer, so an unset value reads as 0, unlike the nullable LanguageSpokenID in
    ''' NutritionEducationClassSearchCriteria.
    ''' </summary>
    Public Property LanguageSpokenID As Integer
    Public Property PreferredTime As Model.TimeSlot
    Public Property AppointmentTypes As List(Of AppointmentTypeSearchFilter)

    Public Property IsWICStaff As Boolean
    Public Property IsGenericStaff As Boolean

End Class

Public Class ScheduledAppointmentSearchCriteria
    Inherits ClinicMasterCalendarSearchCriteria
    '''<summary>
    ''' added this WicID property for DE2440
    ''' </summary>
    Public Property WicID As String
    Public Property ParticipantID As String
    Public Property DateOfBirth As Nullable(Of DateTime)
    Public Property IsFirstNameExact As Boolean

    Public Property IsLastNameExact As Boolean
End Class

Public Class NutritionEducationClassSearchCriteria
    Inherits ClinicMasterCalendarSearchCriteria

    Public Property EducationTopicIDs As List(Of Integer)
    Public Property PreferredTime() As Model.TimeSlot
    Public Property HighRisk As Boolean
    Public Property IncludeOverbookingSlots As Boolean ' DE2277/2053
    Public Property RequiredSpecialNeedIDs As List(Of Integer)

    ''' <summary>
    ''' Nullable, so Nothing can stand apart from any real ID.
    ''' </summary>
    Public Property LanguageSpokenID As Nullable(Of Integer)

    Public Property NotFetchClosedClass() As Boolean

End Class

#End Region

#Region " Calendar Available Hours "

Public Class CalendarAvailableHours
    Inherits DependencyObject
    ''' <summary>
    ''' Backing store for Instance; it stays Nothing until Instance is first read.
    ''' </summary>
    Private Shared m_Instance As CalendarAvailableHours

    ''' <summary>
    ''' The metadata defaults (00:00, 23:59:59 and 30 minutes) are overridden by the constructor.
    ''' They only show again if a value is cleared with ClearValue.
    ''' </summary>
    Public Shared ReadOnly DayStartTimeProperty As DependencyProperty =
    DependencyProperty.Register("DayStartTime", GetType(TimeSpan), GetType(CalendarAvailableHours),
    New PropertyMetadata(New TimeSpan))

    Public Shared ReadOnly DayEndTimeProperty As DependencyProperty =
    DependencyProperty.Register("DayEndTime", GetType(TimeSpan), GetType(CalendarAvailableHours),
    New PropertyMetadata(New TimeSpan(23, 59, 59)))

    Public Shared ReadOnly TimeIntervalProperty As DependencyProperty =
    DependencyProperty.Register("TimeInterval", GetType(TimeSpan), GetType(CalendarAvailableHours),
    New PropertyMetadata(New TimeSpan(0, 30, 0)))


    ''' <summary>
    ''' Private, so Instance is the only way to get an object. For example, 06:00 to 21:00 spans 15
    ''' hours, which at 15 minutes per slot gives 60 intervals.
    ''' </summary>
    Private Sub New()
        Me.DayStartTime = New TimeSpan(6, 0, 0)
        Me.DayEndTime = New TimeSpan(21, 0, 0)
        Me.TimeInterval = New TimeSpan(0, 15, 0)

    End Sub

    Public Property DayStartTime As TimeSpan
        Get
            ' GetValue returns Object, so the stored value is unboxed back to TimeSpan.
            Return CType(Me.GetValue(DayStartTimeProperty), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            Me.SetValue(DayStartTimeProperty, value)
        End Set
    End Property
    Public Property DayEndTime As TimeSpan
        Get
            Return CType(Me.GetValue(DayEndTimeProperty), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            Me.SetValue(DayEndTimeProperty, value)
        End Set
    End Property
    Public Property TimeInterval As TimeSpan
        Get
            Return CType(Me.GetValue(TimeIntervalProperty), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            Me.SetValue(TimeIntervalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Property Instance() As CalendarAvailableHours
        Get
            ' The instance is created on first access without locking. As a DependencyObject, it
            ' belongs to the thread that creates it, and GetValue or SetValue from another thread
            ' throws.
            If m_Instance Is Nothing Then
                m_Instance = New CalendarAvailableHours
            End If
            Return m_Instance
        End Get
    End Property
End Class

#End Region
