Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Printer font weight lookup item.
    ''' </summary>
    Public Class FontWeight
        Inherits LookupBase

    End Class

End Namespace
