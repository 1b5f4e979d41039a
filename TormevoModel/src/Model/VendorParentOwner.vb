Namespace Tormevo.Model
    ''' <summary>
    ''' An owner of a corporate parent (VendorParent), with the share owned.
    ''' </summary>
    Public Class VendorParentOwner
        Inherits ModelBase

        Public Property VendorParentID As Integer
        Public Property Person As Person
        Public Property Phone As Phone
        Public Property ResidentialAddress As Address
        Public Property PercentOwned As Decimal
        Public Property IsActive As Boolean = True
    End Class
End Namespace
