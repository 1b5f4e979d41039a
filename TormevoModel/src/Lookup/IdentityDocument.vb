Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Identity Document lookup value, as the view models read it.
    ''' </summary>
    Public Class IdentityDocument
        Inherits LookupBase
    End Class
End Namespace
