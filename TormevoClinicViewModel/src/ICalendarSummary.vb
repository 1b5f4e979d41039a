''' <summary>
''' A calendar day that also holds resource days and child summary days in
''' ThreadSafeObservableCollection properties and declares ItemsChangedEvent. ClearResources takes
''' its list ByRef, so an implementation may replace the caller's variable and not only empty it.
''' </summary>
Public Interface ICalendarSummary
    Inherits ICalendarDay

    Event ItemsChangedEvent()
    Sub ClearResources(ByRef ResourceDayList As IList(Of IResourceDay))
    Sub ClearResourcesWithChildren()

    Property ID As Guid
    ReadOnly Property ResourceDaysWithAllChildren As IList(Of IResourceDay)
    ReadOnly Property SummaryDaysWithAllChildren As IList(Of ICalendarSummary)
    ReadOnly Property Resources As IList(Of CalendarResource)
    Property ChildSummaryDays As Framework.ThreadSafeObservableCollection(Of ICalendarSummary)
    Property ResourceDays As Framework.ThreadSafeObservableCollection(Of IResourceDay)

End Interface
