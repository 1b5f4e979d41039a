Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Ownership Type lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorOwnershipType
        Inherits LookupBase
    End Class
End Namespace
