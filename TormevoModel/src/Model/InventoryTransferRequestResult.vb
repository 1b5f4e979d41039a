Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Transfer Request Result record, as the view models read it.
    ''' </summary>
    Public Class InventoryTransferRequestResult
        Public Property InventoryTransferRequest As InventoryTransferRequest
    End Class
End Namespace
