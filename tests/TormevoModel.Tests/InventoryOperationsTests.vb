<Collection("DataServices")>
Public Class InventoryOperationsTests

    Private ReadOnly m_Client As InventoryOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of InventoryOperationsClient)()
    End Sub

    <Fact>
    Public Sub ReservedItemNamesTheFamilyHoldingIt()
        Assert.Equal("0|7701|1", m_Client.Reserve(9901, 5501, 7701))
    End Sub

End Class

''' <summary>The inventory reservation calls of the tests, made in the client's domain.</summary>
Public Class InventoryOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>Reserves the item for the family in the warehouse; answers "reserved before|reserved after|the item's transactions".</summary>
    Public Function Reserve(WarehouseID As Integer, ItemID As Integer, FamilyID As Integer) As String
        Dim before As Integer = InventoryTransaction.GetCurrentlyReservedFamilyID(ItemID)
        Dim warehouse As New Warehouse With {.ID = WarehouseID}
        warehouse.ReserveItemFromInventory(ItemID, 1, FamilyID, 0, False)
        Return before & "|" & InventoryTransaction.GetCurrentlyReservedFamilyID(ItemID) & "|" & InventoryTransaction.GetInventoryTransactionByItemID(ItemID).Count
    End Function

End Class
