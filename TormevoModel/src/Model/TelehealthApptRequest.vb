Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Appt Request record, as the view models read it.
    ''' </summary>
    Public Class TelehealthApptRequest
        Inherits ModelBase

        Public Property FamilyID As Integer
        Public Property ClinicID As Integer
        ''' <summary>A request to move an appointment (AppointmentID) rather than for a new one.</summary>
        Public Property IsReschedule As Boolean
        Public Property AppointmentID As Integer?
        Public Property RequestDate As Date
        ''' <summary>The request was answered (an appointment made or moved).</summary>
        Public Property IsCompleted As Boolean
    End Class
End Namespace
