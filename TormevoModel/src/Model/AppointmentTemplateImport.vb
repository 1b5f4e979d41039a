Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template import record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateImport
        Inherits ModelBase

        Public Property AppointmentTemplateImportAppointmentTypes As List(Of AppointmentTemplateImportAppointmentType)
        Public Property AppointmentTemplateImportTemplates As List(Of AppointmentTemplateImportTemplate)
        Public Property DestinationClinic As Clinic
        Public Property SourceClinic As Clinic

    End Class

End Namespace
