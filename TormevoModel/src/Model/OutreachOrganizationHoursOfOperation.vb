Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization Hours Of Operation record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationHoursOfOperation
        Inherits ModelBase

        Public Property StartTime As Short?
        Public Property EndTime As Short?
        Public Property TwentyFourHour As Boolean
        Public Property Closed As Boolean
        Public Property DayOfWeek As Short
        Public Property OutreachOrganizationID As Integer
    End Class
End Namespace
