Namespace Tormevo.Model.His
    ''' <summary>
    ''' out Results record, as the view models read it.
    ''' </summary>
    Public Class outResults
        Public Property demographics As String
        Public Property appointmentsxtimes As String
    End Class
End Namespace
