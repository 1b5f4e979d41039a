Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours template time slot record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursTemplateTimeSlot
        Inherits ModelBase

        Public Property ClinicHoursTemplateID As Integer
        ''' <summary>The week day of a week template's slot; Nothing in a single-day template.</summary>
        Public Property DayOfWeek As DayOfWeek?
        Public Property EndTime As TimeSpan?
        Public Property StartTime As TimeSpan?

        Public Function ShallowCopy() As ClinicHoursTemplateTimeSlot
            Return CType(MemberwiseClone(), ClinicHoursTemplateTimeSlot)
        End Function

    End Class

End Namespace
