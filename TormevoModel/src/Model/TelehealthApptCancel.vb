Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Appt Cancel record, as the view models read it.
    ''' </summary>
    Public Class TelehealthApptCancel
        Inherits ModelBase

        Public Property FamilyID As Integer
        Public Property ClinicID As Integer
        Public Property AppointmentID As Integer
        Public Property CancelDate As Date
    End Class
End Namespace
