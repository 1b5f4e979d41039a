Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template import template record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateImportTemplate
        Inherits ModelBase

    End Class

End Namespace
