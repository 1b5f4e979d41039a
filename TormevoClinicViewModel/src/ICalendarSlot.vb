''' <summary>
''' A stretch of calendar time that can conflict with another one.
''' </summary>
Public Interface ICalendarSlot
    Property IsConflictingTimeslot As Boolean
End Interface
