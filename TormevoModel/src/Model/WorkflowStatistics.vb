Namespace Tormevo.Model
    ''' <summary>
    ''' Workflow Statistics record, as the view models read it.
    ''' </summary>
    Public Class WorkflowStatistics
        ''' <summary>Average minutes from check-in to check-out.</summary>
        Public Property AverageTotalAppointmentTime As Double
        ''' <summary>Average seconds of waiting between the functions of a visit.</summary>
        Public Property AverageTotalWaitTime As Double
        ''' <summary>Average seconds spent in the functions of a visit.</summary>
        Public Property AverageTotalServiceTime As Double
        Public Property LocalAgencyName As String
        Public Property LocalAgencyID As Integer
        Public Property ClinicName As String
        Public Property ClinicID As Integer
        Public Property AppointmentTypeName As String
    End Class
End Namespace
