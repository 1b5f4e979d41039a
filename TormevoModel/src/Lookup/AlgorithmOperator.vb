Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Algorithm operator lookup item.
    ''' </summary>
    Public Class AlgorithmOperator
        Inherits LookupBase

    End Class

End Namespace
