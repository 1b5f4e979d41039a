Namespace Tormevo.Model

    ''' <summary>
    ''' Algorithm record, as the view models read it.
    ''' </summary>
    Public Class Algorithm
        Inherits ModelBase

    End Class

End Namespace
