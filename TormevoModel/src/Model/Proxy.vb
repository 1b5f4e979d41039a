Namespace Tormevo.Model
    ''' <summary>
    ''' Proxy record, as the view models read it.
    ''' </summary>
    Public Class Proxy
        Inherits ModelBase

        Public Property AssignedDate As Date?
        Public Property FirstName As String
        Public Property LastName As String
        Public Property DateOfBirth As Date?
        Public Property MiddleName As String
        Public Property CommentThreadID As Integer?
    End Class
End Namespace
