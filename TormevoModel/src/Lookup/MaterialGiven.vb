Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Material Given lookup value, as the view models read it.
    ''' </summary>
    Public Class MaterialGiven
        Inherits LookupBase
    End Class
End Namespace
