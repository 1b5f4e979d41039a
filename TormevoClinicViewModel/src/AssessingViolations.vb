''' <summary>
''' Carries one violation-triggering event with its suggested disqualification totals in months and
''' days, the related vendor violations, and an investigation ID.
''' </summary>
Public Class AssessingViolations
    Public Property ViolationTriggeringEvent As Model.IViolationTriggeringEvent
    Public Property TotalSuggestedDisqualificationMonths As Integer
    Public Property TotalSuggestedSanctionPointDisqualificationDays As Integer
    Public Property DisqualificationViolations As List(Of Model.VendorViolation)
    Public Property InvestigationID As Integer
End Class
