Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Appointment record, as the view models read it.
    ''' </summary>
    Public Class TelehealthAppointment
        Public Property Appointment As Appointment
        Public Property AppointmentID As Integer
    End Class
End Namespace
