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

        ''' <summary>Every template import made into the clinic: the import history.</summary>
        Public Shared Function GetTemplatesImported(DestinationClinicID As Integer) As IList(Of AppointmentTemplateImport)
            Return DataServicesFactory.GetAppointmentDataService().GetAppointmentTemplateImportsByDestinationClinicID(DestinationClinicID)
        End Function

        ''' <summary>The template imports made from the source clinic into the destination clinic.</summary>
        Public Shared Function GetAppointmentTemplateImport(SourceClinicID As Integer, DestinationClinicID As Integer) As List(Of AppointmentTemplateImport)
            Return GetTemplatesImported(DestinationClinicID).Where(Function(_I) _I.SourceClinic IsNot Nothing AndAlso _I.SourceClinic.ID = SourceClinicID).ToList()
        End Function


        ''' <summary>
        ''' Copies the listed templates of the source clinic to the destination clinic (slot
        ''' templates' appointment types mapped by the listed appointment types, system-defined ones
        ''' by name), creates the destination types asked for, and records the import. Returns the
        ''' record with the copies' IDs.
        ''' </summary>
        Public Shared Function ImportTemplates(Import As AppointmentTemplateImport) As AppointmentTemplateImport
            Import.CreatedByAppUserID = AppUser.LoggedInUserID
            Import.LastModifiedByAppUserID = AppUser.LoggedInUserID
            Return DataServicesFactory.GetAppointmentDataService().ImportAppointmentTemplates(Import)
        End Function

    End Class

End Namespace
