Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Method lookup value, as the view models read it.
    ''' </summary>
    Public Class Method
        Inherits LookupBase
    End Class
End Namespace
