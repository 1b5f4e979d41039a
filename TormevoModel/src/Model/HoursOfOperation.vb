Namespace Tormevo.Model
    ''' <summary>
    ''' A vendor's or organization's opening hours on one weekday. DayOfWeek runs 0 (Sunday) to
    ''' 6 (Saturday), as System.DayOfWeek; StartTime and EndTime are hours, Nothing when not set.
    ''' </summary>
    Public Class HoursOfOperation
        Inherits ModelBase

        Public Property VendorOperationID As Integer
        Public Property DayOfWeek As Short
        Public Property Closed As Boolean
        Public Property TwentyFourHour As Boolean
        Public Property StartTime As Short?
        Public Property EndTime As Short?
    End Class
End Namespace
