' Holds the criteria for a calendar search as a change-notifying object: the chosen groups, event
' subtypes, resources, resource types, attendees and days of week, plus a start/end range. Every
' setter stores its value and then raises PropertyChanged so bound views refresh. The start and
' end instants are each written through two properties. StartDate and EndDate replace only the day
' and keep the stored time. DisplayStartTime and DisplayEndTime replace only the time and keep the
' stored day, and they obey AllDay. So AllDay should be set before the display times are assigned.
Imports System.ComponentModel
Imports Tormevo.Clinic.DTO
Imports Tormevo.Framework

Public Class CalendarCriteriaBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Only ScheduledEventSubTypes, Resources and Attendees create their collection on first read;
    ''' Groups, AvailableEventSubTypes, ResourceTypes and DaysOfWeek return Nothing until a caller
    ''' assigns them.
    ''' </summary>
    Private m_Groups As ThreadSafeObservableCollection(Of CalendarGroup)
    Private m_AvailableTimeSlotEventSubTypes As ThreadSafeObservableCollection(Of CalendarEventSubType)
    Private m_ScheduledEventSubTypes As ThreadSafeObservableCollection(Of CalendarEventSubType)
    ''' <summary>
    ''' Unlike the other lists this is a plain List, so adding or removing days raises no collection
    ''' event; only replacing the whole list notifies bindings.
    ''' </summary>
    Private m_DaysOfWeek As List(Of DayOfWeek)
    Private m_Resources As ThreadSafeObservableCollection(Of CalendarResource)
    Private m_Attendees As ThreadSafeObservableCollection(Of CalendarContact)
    Private m_ResourceTypes As ThreadSafeObservableCollection(Of CalendarResourceType)
    ''' <summary>
    ''' Each date field carries both a day and a time of day, and the two parts are written by
    ''' different properties (StartDate/EndDate for the day, DisplayStartTime/DisplayEndTime for the
    ''' time).
    ''' </summary>
    Private m_StartDate As Date
    Private m_EndDate As Date
    Private m_AllDay As Boolean

    Public Overridable Property AllDay As Boolean
        Get
            Return m_AllDay
        End Get
        Set(ByVal value As Boolean)
            m_AllDay = value
            RaisePropertyChanged("AllDay")
        End Set
    End Property

    Public Overridable Property Groups As ThreadSafeObservableCollection(Of CalendarGroup)
        Get
            Return m_Groups
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of CalendarGroup))
            m_Groups = value
            RaisePropertyChanged("Groups")
        End Set
    End Property


    Public Overridable Property AvailableEventSubTypes As ThreadSafeObservableCollection(Of CalendarEventSubType)
        Get
            Return m_AvailableTimeSlotEventSubTypes
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of CalendarEventSubType))
            m_AvailableTimeSlotEventSubTypes = value
            RaisePropertyChanged("AvailableEventSubTypes")
        End Set
    End Property

    Public Overridable Property ScheduledEventSubTypes As ThreadSafeObservableCollection(Of CalendarEventSubType)
        Get
            ' Creating the empty collection here raises no PropertyChanged, so a binding that read
            ' Nothing earlier is not told about the new instance.
            If m_ScheduledEventSubTypes Is Nothing Then
                m_ScheduledEventSubTypes = New ThreadSafeObservableCollection(Of CalendarEventSubType)
            End If
            Return m_ScheduledEventSubTypes
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of CalendarEventSubType))
            ' Assigning Nothing is accepted; the next read then builds a fresh empty collection
            ' instead of returning Nothing.
            m_ScheduledEventSubTypes = value
            RaisePropertyChanged("ScheduledEventSubTypes")
        End Set
    End Property

    Public Overridable Property DaysOfWeek As List(Of DayOfWeek)
        Get
            Return m_DaysOfWeek
        End Get
        Set(ByVal value As List(Of DayOfWeek))
            m_DaysOfWeek = value
            RaisePropertyChanged("DaysOfWeek")
        End Set
    End Property

    Public Overridable Property Resources As ThreadSafeObservableCollection(Of CalendarResource)
        Get
            If m_Resources Is Nothing Then
                m_Resources = New ThreadSafeObservableCollection(Of CalendarResource)
            End If
            Return m_Resources
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of CalendarResource))
            m_Resources = value
            RaisePropertyChanged("Resources")
        End Set
    End Property

    Public Overridable Property ResourceTypes As ThreadSafeObservableCollection(Of CalendarResourceType)
        Get
            Return m_ResourceTypes
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of CalendarResourceType))
            m_ResourceTypes = value
            RaisePropertyChanged("ResourceTypes")
        End Set
    End Property

    Public Overridable Property Attendees As ThreadSafeObservableCollection(Of CalendarContact)
        Get
            If m_Attendees Is Nothing Then
                m_Attendees = New ThreadSafeObservableCollection(Of CalendarContact)
            End If
            Return m_Attendees
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of CalendarContact))

            m_Attendees = value
            RaisePropertyChanged("Attendees")

        End Set
    End Property


    Public Overridable Property StartDate As Date
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Date)
            ' Only the day comes from value (via DayAtMidnight); the stored time survives. If the
            ' stored time is 09:30 and value is another day at 14:00, the result is that other day
            ' at 09:30.
            m_StartDate = value.DayAtMidnight.Add(m_StartDate.TimeOfDay)
            ' Only "StartDate" is raised here, although DisplayStartTime reads the same field.
            RaisePropertyChanged("StartDate")
        End Set
    End Property


    Public Overridable Property EndDate As Date
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As Date)
            ' Same day-only rule as StartDate: the day comes from value and the existing time of
            ' day of m_EndDate is kept.
            m_EndDate = value.DayAtMidnight.Add(m_EndDate.TimeOfDay)

            RaisePropertyChanged("EndDate")
        End Set
    End Property

    Public Overridable Property DisplayStartTime As Date
        Get
            Return Me.m_StartDate
        End Get
        Set(ByVal value As Date)
            ' With AllDay set, value is ignored and the start snaps to the beginning of its stored
            ' day; otherwise the stored day is kept and only value's time of day is used.
            If Me.AllDay Then
                ' when we set this value when AllDay is True, we set it to midnight
                Me.m_StartDate = Me.m_StartDate.DayAtMidnight()
            Else
                Me.m_StartDate = Me.m_StartDate.DayAtMidnight.Add(value.TimeOfDay)
            End If
            RaisePropertyChanged("DisplayStartTime")
        End Set
    End Property

    Public Overridable Property DisplayEndTime As Date
        Get
            Return Me.m_EndDate
        End Get
        Set(ByVal value As Date)
            If Me.AllDay Then
                ' when we set this value when AllDay is True, we set it to 23:59:59.999
                m_EndDate = Me.m_EndDate.DayAtMidnight.Add(New TimeSpan(0, 23, 59, 59, 999))
            Else
                ' Keeps the stored end day and takes only value's time of day, e.g. 17:45 from
                ' value gives the stored day at 17:45.
                Me.m_EndDate = m_EndDate.DayAtMidnight.Add(value.TimeOfDay)
            End If
            RaisePropertyChanged("DisplayEndTime")
        End Set
    End Property


#Region " INotifyPropertyChanged implementation "

    ''' <summary>
    ''' Raising this event with no handlers attached does nothing in Visual Basic, so no null check
    ''' is needed before RaiseEvent.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' This method is used to report a change in a property value
    ''' </summary>
    ''' <remarks>PropertyNames can include more than one property separated by commas </remarks>
    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
        ' Each argument raises its own event, in argument order. A call with no arguments binds to
        ' the parameterless overload below instead of running this loop zero times.
        For Each s As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(s))
        Next
    End Sub


    ''' <summary>
    ''' This method is used to report a change in a property value
    ''' </summary>
    ''' <remarks>Report that ALL of the the properties of Me have changed.  Should only be used if multiple properties are related and 
    ''' cannot be updated due to concurrency</remarks>
    Public Sub RaisePropertyChanged()
        ' Raises one event for every property that Reflection.FindProperties reports for the
        ' runtime type, so properties added by subclasses are included too.
        For Each p In Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New PropertyChangedEventArgs(p.Name))
        Next
    End Sub


    Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub


#End Region


End Class
