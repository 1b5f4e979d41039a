Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment type record, as the view models read it.
    ''' </summary>
    Public Class AppointmentType
        Inherits ModelBase

    End Class

End Namespace
