Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Representative Type lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorRepresentativeType
        Inherits LookupBase
    End Class
End Namespace
