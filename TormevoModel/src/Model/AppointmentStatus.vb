Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment status record, as the view models read it.
    ''' </summary>
    Public Class AppointmentStatus
        Inherits ModelBase

    End Class

End Namespace
