Namespace Tormevo.Model

    ''' <summary>
    ''' The navigation pages a visit for an appointment type goes to, by the clinic's appointment types.
    ''' </summary>
    Public Class AppointmentTypeToNavPage

        ''' <summary>The pages of each of the clinic's appointment types that has any: appointment type ID to page IDs.</summary>
        Public Shared Function GetByClinicID(ClinicID As Integer) As Dictionary(Of Integer, List(Of Integer))
            Dim svc = DataServicesFactory.GetAppointmentDataService()
            Dim pages As New Dictionary(Of Integer, List(Of Integer))
            For Each appointmentType In svc.GetAppointmentTypesByClinicID(ClinicID)
                Dim selected = svc.GetNavPagesByAppointmentType(appointmentType.ID).Where(Function(p) p.Selected).Select(Function(p) p.NavPageID).ToList()
                If selected.Count > 0 Then pages(appointmentType.ID) = selected
            Next
            Return pages
        End Function

    End Class

End Namespace
