Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment type search filter record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTypeSearchFilter
        Inherits ModelBase

    End Class

End Namespace
