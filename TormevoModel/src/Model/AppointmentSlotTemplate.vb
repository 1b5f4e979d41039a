Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplate
        Inherits ModelBase

    End Class

End Namespace
