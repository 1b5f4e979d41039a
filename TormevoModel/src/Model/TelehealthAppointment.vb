Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Appointment record, as the view models read it.
    ''' </summary>
    Public Class TelehealthAppointment
        Inherits ModelBase

        Public Property Appointment As Appointment
        Public Property AppointmentID As Integer
        ''' <summary>The participant changed the appointment (or sent something for it) since the staff last opened it.</summary>
        Public Property HasUpdate As Boolean
    End Class
End Namespace
