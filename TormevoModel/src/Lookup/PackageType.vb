Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Package Type lookup value, as the view models read it.
    ''' </summary>
    Public Class PackageType
        Inherits LookupBase
    End Class
End Namespace
