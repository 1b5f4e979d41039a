Namespace Tormevo.Model

    ''' <summary>
    ''' Comment record, as the view models read it.
    ''' </summary>
    Public Class Comment
        Inherits ModelBase

    End Class

End Namespace
