Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Meeting Link record, as the view models read it.
    ''' </summary>
    Public Class TelehealthMeetingLink
    End Class
End Namespace
