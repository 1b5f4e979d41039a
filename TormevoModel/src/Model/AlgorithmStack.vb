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

        ''' <summary>For a placeholder item: True when it stands for a clinic's figure, False for a local agency's.</summary>
        Public Property IsClinicPlaceholder As Boolean

    End Class

End Namespace
