Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours template time slot record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursTemplateTimeSlot
        Inherits ModelBase

    End Class

End Namespace
