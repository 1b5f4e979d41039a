Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' FI void reason lookup item.
    ''' </summary>
    Public Class FIVoidReason
        Inherits LookupBase

    End Class

End Namespace
