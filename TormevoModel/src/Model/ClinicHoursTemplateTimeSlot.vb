Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours template time slot record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursTemplateTimeSlot
        Inherits ModelBase

        Public Property EndTime As Date
        Public Property StartTime As Date

    End Class

End Namespace
