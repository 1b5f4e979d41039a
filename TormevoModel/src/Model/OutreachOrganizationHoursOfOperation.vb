Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization Hours Of Operation record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationHoursOfOperation
        Inherits ModelBase

        Public Property StartTime As TimeSpan
        Public Property EndTime As TimeSpan
        Public Property TwentyFourHour As String
        Public Property Closed As String
        Public Property DayOfWeek As String
        Public Property OutreachOrganizationID As Integer
    End Class
End Namespace
