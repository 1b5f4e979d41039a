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
    End Class
End Namespace
