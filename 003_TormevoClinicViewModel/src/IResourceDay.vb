''' <summary>
''' A calendar day bound to one CalendarResource.
''' </summary>
Public Interface IResourceDay
    Inherits ICalendarDay

    Property Resource As CalendarResource
End Interface
