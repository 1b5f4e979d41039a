Namespace Tormevo.Model

    ''' <summary>
    ''' Algorithm record, as the view models read it.
    ''' </summary>
    Public Class Algorithm
        Inherits ModelBase

        Public Property AlgorithmDisplay As String
        Public Property AlgorithmStack As List(Of AlgorithmStack)
        Public Property CommentThreadID As Integer?
        Public Property Name As String
        Public Property ctAlgorithmDomainID As Integer

    End Class

End Namespace
