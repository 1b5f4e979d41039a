Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Deactivate reason lookup item.
    ''' </summary>
    Public Class DeactivateReason
        Inherits LookupBase

    End Class

End Namespace
