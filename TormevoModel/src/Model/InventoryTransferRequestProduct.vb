Namespace Tormevo.Model
    ''' <summary>
    ''' One product line of an inventory transfer request: the product, the quantity asked for and
    ''' the stock items sent for it.
    ''' </summary>
    Public Class InventoryTransferRequestProduct
        Inherits ModelBase

        Public Property ProductID As Integer
        Public Property Product As Product
        Public Property QuantityRequested As Integer
        Public Property InventoryTransferRequestItems As New List(Of InventoryTransferRequestItem)
    End Class
End Namespace
