Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template time slot record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplateTimeSlot
        Inherits ModelBase

        Public Property AssetTemplateID As Integer
        Public Property DBTimeSlot As TimeSlot
        Public Property DayOfWeek As Integer?
        Public Property EndTime As TimeSpan
        Public Property StartTime As TimeSpan


        ''' <summary>Copies every value of this slot onto the other.</summary>
        Public Sub CopyValuesTo(Target As AssetTemplateTimeSlot)
            For Each [property] In GetType(AssetTemplateTimeSlot).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

    End Class

End Namespace
