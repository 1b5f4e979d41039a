Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Algorithm placeholder lookup item.
    ''' </summary>
    Public Class AlgorithmPlaceholder
        Inherits LookupBase

        Public Property ctAlgorithmDomainID As Integer

    End Class

End Namespace
