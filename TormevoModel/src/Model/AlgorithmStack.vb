Namespace Tormevo.Model

    ''' <summary>
    ''' Algorithm stack record, as the view models read it.
    ''' </summary>
    Public Class AlgorithmStack
        Inherits ModelBase

        Public Property Operand As Object
        Public Property StackOrder As Integer
        Public Property ctAlgorithmFunctionID As Integer?
        Public Property ctAlgorithmOperatorID As Integer?
        Public Property ctAlgorithmPlaceholderID As Integer?

    End Class

End Namespace
