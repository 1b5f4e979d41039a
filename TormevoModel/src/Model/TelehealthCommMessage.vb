Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Comm Message record, as the view models read it.
    ''' </summary>
    Public Class TelehealthCommMessage
        Public Property FirstOpenedDate As Date
        Public Property FirstOpenedByTormevoUserID As Integer
        Public Property Message As String
    End Class
End Namespace
