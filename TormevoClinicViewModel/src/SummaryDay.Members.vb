''' <summary>
''' The backing fields of a summary day: its ID and the resource and child summary days it
''' gathers.
''' </summary>
Partial Public Class SummaryDay

    Private m_ID As Guid
    Private m_ResourceDays As Tormevo.Framework.ThreadSafeObservableCollection(Of IResourceDay)
    Private m_ChildSummaryDays As Tormevo.Framework.ThreadSafeObservableCollection(Of ICalendarSummary)

End Class
