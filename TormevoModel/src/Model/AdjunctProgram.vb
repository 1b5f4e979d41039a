Namespace Tormevo.Model

    ''' <summary>
    ''' Adjunct program record, as the view models read it.
    ''' </summary>
    Public Class AdjunctProgram
        Inherits ModelBase

    End Class

End Namespace
