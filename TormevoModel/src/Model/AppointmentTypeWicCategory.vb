Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment type wic category record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTypeWicCategory
        Inherits ModelBase

    End Class

End Namespace
