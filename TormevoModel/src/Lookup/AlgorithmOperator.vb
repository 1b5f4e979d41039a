Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Algorithm operator lookup item.
    ''' </summary>
    Public Class AlgorithmOperator
        Inherits LookupBase

        ''' <summary>The comparison the operator stands for.</summary>
        Public Property OperatorNameEnum As AlgorithmOperatorName

    End Class

    ''' <summary>The comparisons an algorithm operator stands for.</summary>
    Public Enum AlgorithmOperatorName
        ''' <summary>Not set: no comparison.</summary>
        None = 0
        Equal = 1
        NotEqual = 2
        GreaterThan = 3
        GreaterThanOrEqual = 4
        LessThan = 5
        LessThanOrEqual = 6
    End Enum

End Namespace
