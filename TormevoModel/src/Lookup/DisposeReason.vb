Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Dispose reason lookup item.
    ''' </summary>
    Public Class DisposeReason
        Inherits LookupBase

    End Class

End Namespace
