Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency Family Workflow record, as the view models read it.
    ''' </summary>
    Public Class LocalAgencyFamilyWorkflow
        Public Property ClinicSummaries As List(Of ClinicAppointmentSummary)
        Public Property LocalAgencyID As Integer
        Public Property LocalAgencyName As String
        Public Property ClinicID As Integer
        Public Property ClinicName As String
        Public Property Appointments As List(Of Appointment)
        Public Property CheckedIn As String
        Public Property InProgress As String
        Public Property Completed As String

        ''' <summary>
        ''' Today's (or that day's) family workflow of each local agency of the state: per clinic the
        ''' appointments scheduled, those checked in (with timed functions), those completed (checked
        ''' out) and those in progress (checked in, not yet out), ordered by agency.
        ''' </summary>
        Public Shared Function GetByStateIDAndDate(StateID As Integer, WorkflowDate As Date) As List(Of LocalAgencyFamilyWorkflow)
            Dim clinics = Clinic.GetAllClinics(False)
            Dim result As New List(Of LocalAgencyFamilyWorkflow)
            For Each agency In LocalAgency.GetAllLocalAgencies().Where(Function(a) a.StateAgencyID = StateID).OrderBy(Function(a) a.ID)
                Dim workflow As New LocalAgencyFamilyWorkflow With {.LocalAgencyID = agency.ID, .LocalAgencyName = agency.LocalAgencyName, .ClinicSummaries = New List(Of ClinicAppointmentSummary)}
                For Each agencyClinic In clinics.Where(Function(c) c.LocalAgencyID = agency.ID)
                    Dim scheduled = AppointmentModule.ScheduledAppointmentSearch(New AppointmentSearchCriteriaBase With {.ClinicID = agencyClinic.ID, .StartDate = WorkflowDate.Date, .EndDate = WorkflowDate.Date})
                    Dim visits = WorkflowTiming.GetAppointmentsByClinicAgencyDate(WorkflowDate.Date, Nothing, Nothing, agency.ID, agencyClinic.ID)
                    Dim completed = visits.Where(Function(v) v.CheckOutDateTime.HasValue).Count()
                    workflow.ClinicSummaries.Add(New ClinicAppointmentSummary With {.ClinicID = agencyClinic.ID, .ClinicName = agencyClinic.ClinicName,
                        .Appointments = If(scheduled, New List(Of Appointment)).Count, .CheckedIn = visits.Count, .Completed = completed, .InProgress = visits.Count - completed})
                Next
                result.Add(workflow)
            Next
            Return result
        End Function

    End Class
End Namespace
