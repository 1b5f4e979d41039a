Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Store Type lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorStoreType
        Inherits LookupBase
    End Class
End Namespace
