Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment made type record, as the view models read it.
    ''' </summary>
    Public Class AppointmentMadeType
        Inherits ModelBase

        Public Property DisplayOrder As Integer
        Public Property Name As String

    End Class

End Namespace
