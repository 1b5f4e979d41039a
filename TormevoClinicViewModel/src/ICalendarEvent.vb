''' <summary>
''' An event shown on a scheduling calendar: an appointment, a class, a meeting or a group of a
''' family's appointments (FamilyAppointmentEvent). Events are cloned when copied between days.
''' </summary>
Public Interface ICalendarEvent
    Inherits ICloneable

    Property ID As Integer
    Property StartTime As DateTime
    Property EndTime As DateTime
    Property EventType As CalendarEventType
    Property EventSubType As CalendarEventSubType
    Property Group As CalendarGroup
    Property GroupingID As Integer
    Property Subject As String
    Property Description As String
    Property Location As String
    Property Resources As IList(Of CalendarResource)
    Property Attendees As IList(Of CalendarContact)
    Property SlotType As ICalendarSlotType
    Property Status As CalendarEventStatus
    Property IsConflictingEvent As Boolean
    ''' <summary>
    ''' Comparer used to tell two events apart; Nothing means the default comparison.
    ''' </summary>
    Property EqualityComparerToUse As IEqualityComparer(Of ICalendarEvent)
    ReadOnly Property CanModifyEvent As Boolean
    ReadOnly Property IsPastDayEvent As Boolean
End Interface
