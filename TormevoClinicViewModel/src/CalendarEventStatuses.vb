''' <summary>
''' The status IDs a calendar event carries (CalendarEventStatus.ID, from the appointment or staff
''' event status): 1 scheduled, 2 rescheduled (as the reschedule screens set it), 3 cancelled.
''' </summary>
Public Enum CalendarEventStatuses As Integer
    SCHEDULED = 1
    RESCHEDULED = 2
    CANCELLED = 3
End Enum
