Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Transaction record, as the view models read it.
    ''' </summary>
    Public Class InventoryTransaction
        Inherits ModelBase

        Public Property TransactionType As Lookup.TransactionType
        Public Property TransactionDatetime As Date?
        Public Property Item As Item
        Public Property ItemID As Integer
        Public Shared Function GetInventoryTransactionByItemID(ItemID As Integer) As IList(Of InventoryTransaction)
            Return DataServicesFactory.GetInventoryDataService().GetInventoryTransactionByItemID(ItemID)
        End Function

        Public Property ctTransactionTypeID As Integer

        ''' <summary>The warehouse the transaction was posted in.</summary>
        Public Property WarehouseID As Integer

        Public Shared Function GetCurrentlyReservedFamilyID(ID As Integer) As Integer
            Return DataServicesFactory.GetInventoryDataService().GetCurrentlyReservedFamilyID(ID)
        End Function

        Public Shared Function GetInventoryTransaction(ID As Integer) As InventoryTransaction
            Return DataServicesFactory.GetInventoryDataService().GetInventoryTransaction(ID)
        End Function
        ''' <summary>The family the transaction was made for (0 for none).</summary>
        Public Property FamilyID As Integer

        ''' <summary>How the transaction changed the reserved quantity: a reservation adds, its release subtracts.</summary>
        Public Property ReservedChange As Integer

        ''' <summary>How many units the transaction moved on hand (negative when they left the warehouse).</summary>
        Public Property Quantity As Integer

    End Class
End Namespace
