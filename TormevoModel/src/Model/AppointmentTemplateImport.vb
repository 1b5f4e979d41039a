Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template import record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateImport
        Inherits ModelBase

    End Class

End Namespace
