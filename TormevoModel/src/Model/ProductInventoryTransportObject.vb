Namespace Tormevo.Model

    ''' <summary>
    ''' One product to issue from a warehouse's stock: which product and item, how many, and the
    ''' kind of inventory transaction it is issued as.
    ''' </summary>
    Public Class ProductInventoryTransportObject

        Public Property ProductID As Integer
        Public Property ItemID As Integer
        Public Property Quantity As Integer
        ''' <summary>The inventory transaction type (ctTransactionTypeID) of the issue.</summary>
        Public Property TransactionType As Integer

    End Class

End Namespace
