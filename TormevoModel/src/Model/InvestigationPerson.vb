Namespace Tormevo.Model
    ''' <summary>
    ''' Investigation Person record, as the view models read it.
    ''' </summary>
    Public Class InvestigationPerson
        Public Property AppUserID As Integer
        Public Property FullName As String
    End Class
End Namespace
