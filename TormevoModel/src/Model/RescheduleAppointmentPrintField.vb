Namespace Tormevo.Model

    ''' <summary>
    ''' The fields printed for one family on the notice of appointments rescheduled in mass.
    ''' </summary>
    Public Class RescheduleAppointmentPrintField
        Public Property FamilyID As Integer
        Public Property ParentGuardianName As String
        Public Property PreferredMethodOfContact As Lookup.PreferredMethodOfContact
        Public Property ListofPhones As List(Of Phone)
        Public Property EmailAddress As String
        Public Property RescheduleParticipantAppointmentDetails As New List(Of RescheduleParticipantAppointmentDetail)
    End Class

    ''' <summary>
    ''' One participant's appointment on the notice: its type and its old and new date and time.
    ''' </summary>
    Public Class RescheduleParticipantAppointmentDetail
        Public Property ParticipantID As String
        Public Property ParticipantName As String
        Public Property AppointmentType As String
        Public Property OldScheduledDate As Date
        Public Property OldScheduledTime As String
        Public Property NewScheduledDate As Date
        Public Property NewScheduledTime As String
    End Class

    ''' <summary>
    ''' The answer of the reschedule-in-mass search: each appointment with its first available new
    ''' appointment (Nothing at the same index when none was found), and the notice per family.
    ''' </summary>
    Public Class RescheduleInMassResult
        Public Property Appointments As List(Of Appointment)
        Public Property RescheduledAppointments As List(Of Appointment)
        Public Property PrintFields As List(Of RescheduleAppointmentPrintField)
    End Class

End Namespace
