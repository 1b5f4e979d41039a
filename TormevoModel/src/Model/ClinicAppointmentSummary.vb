Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic appointment summary: result passed between the view models and the data services.
    ''' </summary>
    Public Class ClinicAppointmentSummary

        Public Property Appointments As Integer
        Public Property ClinicID As Integer
        Public Property ClinicName As String
        Public Property Completed As String
        Public Property InProgress As String

    End Class

End Namespace
