Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Nav Module lookup value, as the view models read it.
    ''' </summary>
    Public Class NavModule
        Inherits LookupBase
    End Class
End Namespace
