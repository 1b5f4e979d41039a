Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Batch process lookup item.
    ''' </summary>
    Public Class BatchProcess
        Inherits LookupBase

    End Class

End Namespace
