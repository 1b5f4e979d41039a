Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template import appointment type record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateImportAppointmentType
        Inherits ModelBase

    End Class

End Namespace
