Namespace Tormevo.Model
    ''' <summary>
    ''' One stock item sent on a product line of an inventory transfer request, with the quantities
    ''' approved and received.
    ''' </summary>
    Public Class InventoryTransferRequestItem
        Inherits ModelBase

        Public Property ItemID As Integer
        Public Property InventoryTransferRequestProductID As Integer
        Public Property QuantityApproved As Integer
        Public Property QuantityReceived As Integer
    End Class
End Namespace
