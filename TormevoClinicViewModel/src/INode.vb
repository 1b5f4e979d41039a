''' <summary>
''' A node that can be cloned through ICloneable and carries a CalendarNodeType, a group, a
''' resource, blocked dates, a show flag and its collection of calendar days.
''' </summary>
Public Interface INode
    Inherits ICloneable

    Property ShowNode As Boolean
    Property NodeID As Integer
    Property Name As String
    Property Decription As String
    Property NodeDayType As CalendarNodeType
    Property Group As CalendarGroup
    Property Resource As CalendarResource
    Property BlockedDates As IEnumerable(Of Date)
    Property NodeDayCollection As IEnumerable(Of ICalendarDay)

End Interface
