Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template time slot record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplateTimeSlot
        Inherits ModelBase

        Public Property AssetTemplateID As Integer
        Public Property DBTimeSlot As TimeSlot
        Public Property DayOfWeek As String
        Public Property EndTime As TimeSpan
        Public Property StartTime As TimeSpan

    End Class

End Namespace
