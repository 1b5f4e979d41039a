Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor To Vendor Owner record, as the view models read it.
    ''' </summary>
    Public Class VendorToVendorOwner
        Public Property VendorOwner As VendorOwner
        Public Property IsActive As Boolean
        Public Property PercentOwned As Decimal
    End Class
End Namespace
