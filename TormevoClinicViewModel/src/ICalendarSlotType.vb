''' <summary>
''' The kind of a calendar slot: its name and display text, its precedence when slots overlap, and
''' which panels (events, availability) it affects.
''' </summary>
Public Interface ICalendarSlotType
    Inherits ICloneable

    Property PrecedenceID As Integer
    Property Name As String
    Property DisplayText As String
    Property IsAvailable As Boolean
    Property EffectsEventsPanel As Boolean
    Property EffectsAvailabilityPanel As Boolean
    Property IsConflictingTimeslot As Boolean
End Interface
