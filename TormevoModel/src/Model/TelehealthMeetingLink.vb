Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Meeting Link record, as the view models read it.
    ''' </summary>
    Public Class TelehealthMeetingLink
        Inherits ModelBase

        Public Property AppointmentID As Integer
        Public Property MeetingLink As String
    End Class
End Namespace
