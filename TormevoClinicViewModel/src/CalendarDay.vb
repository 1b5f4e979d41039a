Imports System.Collections.ObjectModel
Imports Tormevo.Framework
Imports System.ComponentModel

''' <summary>
''' CalendarDay
''' </summary>
''' <remarks>
''' Representation of a calendar day that contains a list of time slots and a list of events.
''' </remarks>
Public Class CalendarDay
    Inherits NotifyPropertyChangedBase
    Implements ICalendarDay

#Region "Private variables"
    Protected m_Date As DateTime
    Protected m_Description As String = String.Empty
    Private m_IsBlockedDay As Boolean = False
    Private m_IsWorkingBlockedDay As Boolean = False  'This allows for an exception (when there's a blocked day in which we want to work on).
    Private m_IsHoliday As Boolean = False
    Protected m_TimeSlots As IList(Of TimeSlot) = New List(Of TimeSlot)
    Protected m_ScheduledEvents As IList(Of ICalendarEvent) = New List(Of ICalendarEvent)
    Protected m_BlockedTimes As IList(Of BlockedTime) = New List(Of BlockedTime)
    Protected m_ParentID As String = String.Empty
    Private m_Group As CalendarGroup = New CalendarGroup()
    Private m_IsHidden As Boolean = False
    Private m_IsConflictingDay As Boolean
    Private m_IsSelectedDay As Boolean
#End Region

#Region "Public Properties"
    Public ReadOnly Property IsPastDay As Boolean
        Get
            ' A day counts as past only when it falls strictly before today's date. Today itself
            ' is never past.
            Return [Date] < Tormevo.Model.TormevoDate.Today.Date
        End Get
    End Property

    ''' <summary>
    ''' HasScheduledEvents
    ''' </summary>
    Public ReadOnly Property HasScheduledEvents As Boolean
        Get
            Return (ScheduledEvents.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' HasActivity
    ''' </summary>
    Public ReadOnly Property HasActivity As Boolean
        Get
            ' True when the day has available slots even if nothing is booked in them.
            Return (HasScheduledEvents OrElse HasAvailableTimeSlots)
        End Get
    End Property


    ''' <summary>
    ''' NonWalkInAppointments
    ''' </summary> 
    Public ReadOnly Property NonWalkInAppointments As IList(Of CalendarAppointment)
        Get
            ' Rebuilt from ScheduledAppointments on every read, so each access reruns both
            ' queries.
            Return ScheduledAppointments.Where(Function(appt) Not appt.IsWalkIn).ToList()
        End Get
    End Property


    ''' <summary>
    ''' ScheduledMeetings
    ''' </summary> 
    Public ReadOnly Property ScheduledMeetings As IList(Of ICalendarEvent)
        Get
            Return ScheduledEvents.Where(Function(x) x.EventType = CalendarEventType.Meeting).ToList()
        End Get
    End Property


    ''' <summary>
    ''' ScheduledAppointments
    ''' </summary> 
    Public ReadOnly Property ScheduledAppointments As IList(Of CalendarAppointment)
        Get
            ' Flattens the appointments of every FamilyAppointment event, and Distinct keeps an
            ' appointment that appears in several events only once. Any event whose EventType is
            ' FamilyAppointment must be a FamilyAppointmentEvent, or DirectCast throws.
            Return ScheduledEvents.Where(Function(_SE) _SE.EventType = CalendarEventType.FamilyAppointment).SelectMany(Function(_SE) DirectCast(_SE, FamilyAppointmentEvent).Appointments, Function(_SE, _A) _A).Distinct().ToList()
        End Get
    End Property


    ''' <summary>
    ''' ScheduledClasses
    ''' </summary> 
    Public ReadOnly Property ScheduledClasses As IList(Of ICalendarEvent)
        Get
            Return ScheduledEvents.Where(Function(x) x.EventType = CalendarEventType.CalendarClass).ToList()
        End Get
    End Property


    ''' <summary>
    ''' NoShowRateForAppointments
    ''' </summary> 
    Public ReadOnly Property NoShowRateForAppointments As Double
        Get
            Dim _Percentage As Double = 0.0
            ' With no non-walk-in appointments the rate is 0, which avoids dividing by zero.
            If (Not (NonWalkInAppointments Is Nothing)) AndAlso (NonWalkInAppointments.Count > 0) Then
                ' Only appointments with status ID 4 count toward the numerator.
                Dim _Total As Integer = NonWalkInAppointments.Where(Function(_A) _A.Status.ID = 4).Count
                ' Math.Round uses banker's rounding. For example, 1 of 8 gives 12.5, which rounds
                ' to 12, and 3 of 8 gives 37.5, which rounds to 38.
                _Percentage = Math.Round((CDbl(_Total) / CDbl(NonWalkInAppointments.Count)) * 100, 0)
            End If
            Return _Percentage
        End Get
    End Property


    ''' <summary>
    ''' PercentageOfAppointmentsScheduled
    ''' </summary> 
    Public ReadOnly Property PercentageOfAppointmentsScheduled As Double
        Get
            Dim _Percentage As Double = 0.0
            Dim _TotalElapsedTime As Integer
            Dim _TotalWaste As Integer
            ' This is the ratio of booked appointment minutes to booked minutes plus slot minutes.
            ' Only available slots with precedence 2 or 5 count, and slots that share a SlotID
            ' count once, at their longest span. For example, appointments of 30 and 45 minutes
            ' (75) against slots of 60 and 90 minutes (150) give 75 / 225 = 33.3, rounded to 33.
            ' With no appointments the result is 0 even if slots exist.
            If (Not (ScheduledAppointments Is Nothing)) AndAlso (ScheduledAppointments.Count > 0) Then
                'Total time of all appointments (vs available time slot duration)

                'Defines how many minutes of "waste" having too large of a time slot for an appointment. 
                'The aim is to minimize waste as much as possible.
                'We are going to target pockets of unforeseen appointments (e.g. a 30-minute appointment in a newly added time slot)

                Dim _WasteTimes As List(Of Double) = AvailableTimeSlots _
                    .Where(Function(_I) (_I.SlotType.PrecedenceID = AppointmentModule.TimeSlotType.Available) OrElse (_I.SlotType.PrecedenceID = AppointmentModule.TimeSlotType.Overbooking)) _
                    .GroupBy(Function(_I) _I.SlotID, Function(SlotID, a) New With {.SlotID = SlotID, ._G = a}) _
                    .Select(Function(a) a._G.Max(Function(_T) _T.EndTime - _T.StartTime).TotalMinutes) _
                    .ToList()

                'Iterate the appointments and calculate how much time is checkedout
                For Each _A As CalendarAppointment In ScheduledAppointments
                    ' Each appointment is rounded to whole minutes before it is added to the
                    ' total.
                    _TotalElapsedTime += CInt((_A.EndTime - _A.StartTime).TotalMinutes)
                Next
                For Each _W As Double In _WasteTimes
                    _TotalWaste += CInt(_W)
                Next
                ' Banker's rounding applies here too, as in NoShowRateForAppointments.
                _Percentage = Math.Round((CDbl(_TotalElapsedTime) / CDbl(_TotalElapsedTime + _TotalWaste)) * 100, 0)
            End If
            Return _Percentage
        End Get
    End Property

#End Region


#Region "Public Methods"

#Region "ICalendarDay Implementation"

    ''' <summary>
    ''' Date
    ''' </summary>
    ''' <remarks>
    ''' The date of the calendar day.
    ''' </remarks>
    Public Property [Date] As DateTime Implements Tormevo.Clinic.ViewModel.ICalendarDay.Date
        Get
            Return m_Date
        End Get
        Set
            m_Date = Value
            RaisePropertyChanged("Date")
        End Set
    End Property


    ''' <summary>
    ''' Description
    ''' </summary>
    ''' <remarks>
    ''' A string to describe the calednar day.
    ''' </remarks>
    Public Property Description As String Implements Tormevo.Clinic.ViewModel.ICalendarDay.Description
        Get
            Return m_Description
        End Get
        Set
            m_Description = Value
            RaisePropertyChanged("Description")
        End Set
    End Property


    ''' <summary>
    ''' Group
    ''' </summary>
    ''' <remarks>
    ''' A group that this calendar day is tied to.
    ''' </remarks>
    Public Overridable Property Group As CalendarGroup Implements Tormevo.Clinic.ViewModel.ICalendarDay.Group
        Get
            Return m_Group
        End Get
        Set
            m_Group = Value
            RaisePropertyChanged("Group")
        End Set
    End Property

    ''' <summary>
    ''' ParentID
    ''' </summary>
    ''' <remarks>
    ''' Provides context for Groups that have a heirarchy.
    ''' </remarks>
    Public Property ParentID As String Implements Tormevo.Clinic.ViewModel.ICalendarDay.ParentID
        Get
            Return m_ParentID
        End Get
        Set
            m_ParentID = Value
            RaisePropertyChanged("ParentID")
        End Set
    End Property


    ''' <summary>
    ''' IsBlockedDay
    ''' </summary>
    ''' <remarks>
    ''' Blocks an entire day.
    ''' </remarks>
    Public Property IsBlockedDay As Boolean Implements Tormevo.Clinic.ViewModel.ICalendarDay.IsBlockedDay
        Get
            Return m_IsBlockedDay
        End Get
        Set
            m_IsBlockedDay = Value
            RaisePropertyChanged("IsBlockedDay")
        End Set
    End Property


    ''' <summary>
    ''' IsHoliday
    ''' </summary>
    ''' <remarks>
    ''' True if this calendar day is a holiday
    ''' </remarks>
    Public Property IsHoliday As Boolean Implements Tormevo.Clinic.ViewModel.ICalendarDay.IsHoliday
        Get
            Return m_IsHoliday
        End Get
        Set
            m_IsHoliday = Value
            RaisePropertyChanged("IsHoliday")
        End Set
    End Property


    ''' <summary>
    ''' TimeSlots
    ''' </summary>
    ''' <remarks>
    ''' A calendar day contains time slots.
    ''' </remarks>
    Public Overridable Property TimeSlots As IList(Of TimeSlot) Implements Tormevo.Clinic.ViewModel.ICalendarDay.TimeSlots
        Get
            Return m_TimeSlots
        End Get
        Set
            m_TimeSlots = Value
            RaisePropertyChanged("TimeSlots")
            ' AvailableTimeSlots and EventSubTypes are derived from TimeSlots, so bindings are
            ' told to re-read them. Only replacing the list raises these; adding to or removing
            ' from it in place raises nothing.
            RaisePropertyChanged("AvailableTimeSlots")
            RaisePropertyChanged("EventSubTypes")
        End Set
    End Property


    ''' <summary>
    ''' AvailableTimeSlots
    ''' </summary>
    ''' <remarks>
    ''' The available time slots are time slots that can be assigned events.
    ''' </remarks>
    Public Overridable ReadOnly Property AvailableTimeSlots As IEnumerable(Of TimeSlot) Implements ICalendarDay.AvailableTimeSlots
        Get
            ' This lazy filter is re-evaluated on each enumeration. TimeSlots must not be Nothing
            ' and every slot needs a SlotType, or enumeration throws.
            Return TimeSlots.Where(Function(_Slot) _Slot.SlotType.IsAvailable)
        End Get
    End Property

    Public ReadOnly Property HasAvailableTimeSlots As Boolean Implements ICalendarDay.HasAvailableTimeSlots
        Get
            Return AvailableTimeSlots.Count > 0
        End Get
    End Property


    ''' <summary>
    ''' ScheduledEvents
    ''' </summary>
    ''' <remarks>
    ''' Scheduled events are the events that are scheduled within the time slots.
    ''' </remarks>
    Public Overridable Property ScheduledEvents As IList(Of ICalendarEvent) Implements Tormevo.Clinic.ViewModel.ICalendarDay.ScheduledEvents
        Get
            ' Never returns Nothing, even after the setter was given Nothing.
            If m_ScheduledEvents Is Nothing Then
                m_ScheduledEvents = New List(Of ICalendarEvent)
            End If

            Return m_ScheduledEvents
        End Get
        Set
            m_ScheduledEvents = Value
            RaisePropertyChanged("ScheduledEvents")
        End Set
    End Property

    ''' <summary>
    ''' BlockedTimes
    ''' </summary>
    ''' <remarks>
    ''' Blocked times are times that no events can be scheduled in.
    ''' </remarks>
    Public Overridable Property BlockedTimes As IList(Of BlockedTime) Implements Tormevo.Clinic.ViewModel.ICalendarDay.BlockedTimes
        Get
            ' Like ScheduledEvents, this never returns Nothing.
            If m_BlockedTimes Is Nothing Then
                m_BlockedTimes = New List(Of BlockedTime)
            End If
            Return m_BlockedTimes
        End Get
        Set
            m_BlockedTimes = Value
            RaisePropertyChanged("BlockedTimes")
        End Set
    End Property

    ''' <summary>
    ''' IsHidden
    ''' </summary>
    <DoNotCheckModified()>
    Public Overridable Property IsHidden As Boolean Implements Tormevo.Clinic.ViewModel.ICalendarDay.IsHidden
        Get
            Return m_IsHidden
        End Get
        Set
            m_IsHidden = value
            RaisePropertyChanged("IsHidden")
        End Set
    End Property

    ''' <summary>
    ''' EventSubTypes
    ''' </summary>
    ''' <remarks>
    ''' A collection of calendar event subtypes that have a time slot on this day in the current view.
    ''' </remarks>
    <DoNotCheckModified()>
    Public Overridable ReadOnly Property EventSubTypes As IEnumerable(Of CalendarEventSubType) Implements ICalendarDay.EventSubTypes
        Get
            ' A CalendarEventSubType instance serves as the equality comparer, so duplicates are
            ' decided by that comparer and not by reference.
            Return TimeSlots.Select(Function(_TS) _TS.EventSubType).Distinct(New CalendarEventSubType())
        End Get
    End Property

#End Region

#Region "Old properties"
    ''' <summary>
    ''' IsConflictingDay
    ''' </summary>
    Public Property IsConflictingDay As Boolean
        Get
            Return m_IsConflictingDay
        End Get
        Set(value As Boolean)
            m_IsConflictingDay = value
            RaisePropertyChanged("IsConflictingDay")
        End Set
    End Property

    ''' <summary>
    ''' IsSelectedDay
    ''' </summary>
    Public Property IsSelectedDay As Boolean
        Get
            Return m_IsSelectedDay
        End Get
        Set(value As Boolean)
            m_IsSelectedDay = value
            RaisePropertyChanged("IsSelectedDay")
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Deep copy. Each time slot, event and blocked time is cloned into new lists, so edits to the
    ''' copy's items leave this day untouched. Group must not be Nothing.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim _ClonedCalendarDay As New CalendarDay()
        _ClonedCalendarDay.Date = [Date]
        _ClonedCalendarDay.Description = Description
        _ClonedCalendarDay.Group = CType(Group.Clone(), CalendarGroup)
        _ClonedCalendarDay.ParentID = ParentID
        _ClonedCalendarDay.IsBlockedDay = IsBlockedDay
        _ClonedCalendarDay.IsHoliday = IsHoliday
        _ClonedCalendarDay.IsHidden = IsHidden
        _ClonedCalendarDay.IsConflictingDay = IsConflictingDay

        With _ClonedCalendarDay
            ' The new list is assigned before it is filled, so the Adds go into the copy's own
            ' list and not into this day's.
            .TimeSlots = New List(Of TimeSlot)
            If TimeSlots IsNot Nothing Then
                For Each _TimeSlot As TimeSlot In TimeSlots
                    .TimeSlots.Add(CType(_TimeSlot.Clone, TimeSlot))
                Next
            End If


            .ScheduledEvents = New List(Of ICalendarEvent)
            If ScheduledEvents IsNot Nothing Then
                For Each _Event As ICalendarEvent In ScheduledEvents
                    .ScheduledEvents.Add(CType(_Event.Clone(), ICalendarEvent))
                Next
            End If


            .BlockedTimes = New List(Of BlockedTime)
            If BlockedTimes IsNot Nothing Then
                For Each _BlockedTime As BlockedTime In BlockedTimes
                    .BlockedTimes.Add(CType(_BlockedTime.Clone, BlockedTime))
                Next
            End If

        End With

        Return _ClonedCalendarDay
    End Function

#End Region


End Class
