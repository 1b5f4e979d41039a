Namespace Tormevo.Model
    ''' <summary>
    ''' Workflow Statistics record, as the view models read it.
    ''' </summary>
    Public Class WorkflowStatistics
        Public Property AverageTotalAppointmentTime As Double
        Public Property AverageTotalWaitTime As Double
        Public Property AverageTotalServiceTime As Double
        Public Property LocalAgencyName As String
        Public Property LocalAgencyID As Integer
        Public Property ClinicName As String
        Public Property ClinicID As Integer
        Public Property AppointmentTypeName As String
    End Class
End Namespace
