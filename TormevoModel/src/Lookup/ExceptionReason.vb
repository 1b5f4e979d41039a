Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Exception reason lookup item.
    ''' </summary>
    Public Class ExceptionReason
        Inherits LookupBase

    End Class

End Namespace
