Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Bloodwork deferred reason lookup item.
    ''' </summary>
    Public Class BloodworkDeferredReason
        Inherits LookupBase

    End Class

End Namespace
