Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template time slot record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlot
        Inherits ModelBase

    End Class

End Namespace
