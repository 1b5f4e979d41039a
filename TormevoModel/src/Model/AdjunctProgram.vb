Namespace Tormevo.Model

    ''' <summary>
    ''' Adjunct program record, as the view models read it.
    ''' </summary>
    Public Class AdjunctProgram
        Inherits ModelBase

        Public Property IsMedicaid As Boolean
        Public Property ProgramName As String

    End Class

End Namespace
