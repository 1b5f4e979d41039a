Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment made type record, as the view models read it.
    ''' </summary>
    Public Class AppointmentMadeType
        Inherits ModelBase

    End Class

End Namespace
