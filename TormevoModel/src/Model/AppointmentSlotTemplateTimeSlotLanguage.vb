Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template time slot language record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlotLanguage
        Inherits ModelBase

    End Class

End Namespace
