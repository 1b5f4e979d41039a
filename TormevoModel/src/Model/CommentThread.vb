Namespace Tormevo.Model

    ''' <summary>
    ''' Comment thread record, as the view models read it.
    ''' </summary>
    Public Class CommentThread
        Inherits ModelBase

        Public Property Comments As List(Of Comment)
        Public Property DisplayComment As String

    End Class

End Namespace
