Namespace Tormevo.Model
    ''' <summary>
    ''' Workflow Statistics record, as the view models read it.
    ''' </summary>
    Public Class WorkflowStatistics
        Public Property AverageTotalAppointmentTime As DateTime
        Public Property AverageTotalWaitTime As DateTime
        Public Property AverageTotalServiceTime As DateTime
        Public Property LocalAgencyName As String
        Public Property LocalAgencyID As Integer
        Public Property ClinicName As String
        Public Property ClinicID As Integer
        Public Property AppointmentTypeName As String
    End Class
End Namespace
