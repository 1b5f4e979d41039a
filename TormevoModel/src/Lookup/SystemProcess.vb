Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' System Process lookup value, as the view models read it.
    ''' </summary>
    Public Class SystemProcess
        Inherits LookupBase
    End Class
End Namespace
