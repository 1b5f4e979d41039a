Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Authorization Status lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorAuthorizationStatus
        Inherits LookupBase
    End Class
End Namespace
