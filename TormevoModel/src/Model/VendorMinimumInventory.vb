Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Minimum Inventory record, as the view models read it.
    ''' </summary>
    Public Class VendorMinimumInventory
        Inherits ModelBase

        Public Property PeerGroupID As Integer
        Public Property VendorMinimumInventoryDetails As String
    End Class
End Namespace
