Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template base record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateBase
        Inherits ModelBase

    End Class

End Namespace
