Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the inventory transfer request statuses (ctInventoryTransferRequestStatusID).
    ''' </summary>
    Public Enum InventoryTransferRequestStatusEnum
        Approved = 2
    End Enum

End Namespace
