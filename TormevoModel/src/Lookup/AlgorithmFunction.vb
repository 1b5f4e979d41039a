Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Algorithm function lookup item.
    ''' </summary>
    Public Class AlgorithmFunction
        Inherits LookupBase

    End Class

End Namespace
