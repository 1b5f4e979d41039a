Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Appt Cancel record, as the view models read it.
    ''' </summary>
    Public Class TelehealthApptCancel
        Public Property FamilyID As Integer
    End Class
End Namespace
