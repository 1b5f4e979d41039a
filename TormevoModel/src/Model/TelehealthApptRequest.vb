Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Appt Request record, as the view models read it.
    ''' </summary>
    Public Class TelehealthApptRequest
        Inherits ModelBase

        Public Property FamilyID As Integer
    End Class
End Namespace
