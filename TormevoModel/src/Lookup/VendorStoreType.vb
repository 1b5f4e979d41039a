Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Store Type lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorStoreType
        Inherits LookupBase
        Public Property TIPCode As String
    End Class
End Namespace
