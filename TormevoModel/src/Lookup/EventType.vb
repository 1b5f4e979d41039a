Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Event type lookup item.
    ''' </summary>
    Public Class EventType
        Inherits LookupBase

    End Class

End Namespace
