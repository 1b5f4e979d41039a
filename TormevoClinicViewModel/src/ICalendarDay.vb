''' <summary>
''' One day of a calendar: its time slots, the events scheduled on it and the times blocked on it.
''' </summary>
Public Interface ICalendarDay
    Inherits ICloneable

    Property [Date] As DateTime
    Property Description As String
    Property Group As CalendarGroup
    Property ParentID As String
    Property IsBlockedDay As Boolean
    Property IsHoliday As Boolean
    Property IsHidden As Boolean
    Property TimeSlots As IList(Of TimeSlot)
    Property ScheduledEvents As IList(Of ICalendarEvent)
    Property BlockedTimes As IList(Of BlockedTime)
    ''' <summary>
    ''' The time slots that events can still be booked into.
    ''' </summary>
    ReadOnly Property AvailableTimeSlots As IEnumerable(Of TimeSlot)
    ReadOnly Property HasAvailableTimeSlots As Boolean
    ReadOnly Property EventSubTypes As IEnumerable(Of CalendarEventSubType)
End Interface
