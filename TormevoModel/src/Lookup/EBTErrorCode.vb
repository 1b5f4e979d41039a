Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' EBT error code lookup item.
    ''' </summary>
    Public Class EBTErrorCode
        Inherits LookupBase

    End Class

End Namespace
