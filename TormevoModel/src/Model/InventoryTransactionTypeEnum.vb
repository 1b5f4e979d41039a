Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the inventory transaction types (InventoryTransaction.TransactionType.ID) the screens name.
    ''' </summary>
    Public Enum InventoryTransactionTypeEnum
        ''' <summary>An item issued (deployed) to a participant.</summary>
        Deployment = 7
    End Enum

End Namespace
