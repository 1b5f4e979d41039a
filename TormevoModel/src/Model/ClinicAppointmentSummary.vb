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

        ''' <summary>The clinic's appointments of the day, counted as scheduled, checked in, in progress and completed.</summary>
        Public Shared Function GetByClinicID(ClinicID As Integer, Day As Date) As ClinicAppointmentSummary
            Return DataServicesFactory.GetAppointmentDataService().GetClinicAppointmentSummary(ClinicID, Day)
        End Function

    End Class

End Namespace
