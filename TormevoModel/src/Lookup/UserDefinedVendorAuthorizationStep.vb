Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' User Defined Vendor Authorization Step lookup value, as the view models read it.
    ''' </summary>
    Public Class UserDefinedVendorAuthorizationStep
        Inherits LookupBase
    End Class
End Namespace
