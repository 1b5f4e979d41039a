Namespace Tormevo.Model

    ''' <summary>
    ''' Algorithm stack record, as the view models read it.
    ''' </summary>
    Public Class AlgorithmStack
        Inherits ModelBase

    End Class

End Namespace
