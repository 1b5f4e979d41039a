Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' System Defined Vendor Authorization Step lookup value, as the view models read it.
    ''' </summary>
    Public Class SystemDefinedVendorAuthorizationStep
        Inherits LookupBase
    End Class
End Namespace
