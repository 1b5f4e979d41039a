Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Check position lookup item.
    ''' </summary>
    Public Class CheckPosition
        Inherits LookupBase

    End Class

End Namespace
