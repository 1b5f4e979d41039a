Namespace Tormevo.Model

    ''' <summary>
    ''' Comment thread record, as the view models read it.
    ''' </summary>
    Public Class CommentThread
        Inherits ModelBase

    End Class

End Namespace
