Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Algorithm placeholder lookup item.
    ''' </summary>
    Public Class AlgorithmPlaceholder
        Inherits LookupBase

    End Class

End Namespace
