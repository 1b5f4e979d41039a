''' <summary>
''' A calendar day bound to one CalendarResource.
''' </summary>
Public Interface IResourceDay
    Inherits ICalendarDay

    Property Resource As CalendarResource

    ''' <summary>
    ''' The ID of the resource the day belongs to (staff, asset or location).
    ''' </summary>
    ReadOnly Property ResourceID As Integer
End Interface
