Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Printer font lookup item.
    ''' </summary>
    Public Class Font
        Inherits LookupBase

    End Class

End Namespace
