Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Grant Type lookup value, as the view models read it.
    ''' </summary>
    Public Class GrantType
        Inherits LookupBase
    End Class
End Namespace
