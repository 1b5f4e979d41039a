Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment status record, as the view models read it.
    ''' </summary>
    Public Class AppointmentStatus
        Inherits ModelBase

        Public Property DisplayOrder As Integer
        Public Property Name As String

    End Class

End Namespace
