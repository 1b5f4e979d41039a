Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic appointment summary: result passed between the view models and the data services.
    ''' </summary>
    Public Class ClinicAppointmentSummary

        Public Property Appointments As Integer
        Public Property ClinicID As Integer
        Public Property CheckedIn As Integer
        Public Property ClinicName As String
        Public Property Completed As Integer
        Public Property InProgress As Integer

    End Class

End Namespace
