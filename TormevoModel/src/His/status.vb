Namespace Tormevo.Model.His
    ''' <summary>
    ''' status record, as the view models read it.
    ''' </summary>
    Public Class status
        Public Property statusId As String
        Public Property statusMessage As String
    End Class
End Namespace
