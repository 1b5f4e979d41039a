Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic appointment summary: result passed between the view models and the data services.
    ''' </summary>
    Public Class ClinicAppointmentSummary

    End Class

End Namespace
