Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Region lookup value, as the view models read it.
    ''' </summary>
    Public Class Region
        Inherits LookupBase
    End Class
End Namespace
