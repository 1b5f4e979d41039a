Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Reason the EBT system rejected a redemption transaction lookup item.
    ''' </summary>
    Public Class EBTRejectionReason
        Inherits LookupBase

    End Class

End Namespace
