''' <summary>
''' A filter receives a SummaryDaySummary and returns one through Update or Refresh, and its
''' IsActive property can be read and set.
''' </summary>
Public Interface ICalendarFilterCondition
    Function Update(ByVal FilterResultData As SummaryDaySummary) As SummaryDaySummary
    Function Refresh(ByVal FilterResultData As SummaryDaySummary) As SummaryDaySummary
    Property IsActive As Boolean
End Interface
