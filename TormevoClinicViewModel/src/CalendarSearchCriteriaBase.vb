''' <summary>
''' Abstract criteria type that calendar search engines accept as search input.
''' </summary>
Public MustInherit Class CalendarSearchCriteriaBase
    Inherits CalendarCriteriaBase
End Class
