''' <summary>
''' The fields printed for one family on the notice of appointments rescheduled in mass.
''' </summary>
Public Class RescheduleAppointmentPrintField
    Inherits ViewModelBase

    Public Property FamilyID As Integer
    Public Property ParentGuardianName As String
    Public Property PreferredMethodOfContact As Model.Lookup.PreferredMethodOfContact
    Public Property ListofPhones As List(Of Model.Phone)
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
