Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Printer font style lookup item.
    ''' </summary>
    Public Class FontStyle
        Inherits LookupBase

    End Class

End Namespace
