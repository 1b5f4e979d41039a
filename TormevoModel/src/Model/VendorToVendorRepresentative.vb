Namespace Tormevo.Model
    ''' <summary>
    ''' Links a vendor representative to a vendor the representative acts for.
    ''' </summary>
    Public Class VendorToVendorRepresentative
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property VendorRepresentativeID As Integer
    End Class
End Namespace
