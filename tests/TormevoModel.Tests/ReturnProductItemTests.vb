<Collection("DataServices")>
Public Class ReturnProductItemTests

    Private ReadOnly m_Client As ReturnProductItemClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of ReturnProductItemClient)()
    End Sub

    <Fact>
    Public Sub ReturnedItemIsBackInStockAndNoLongerIssued()
        Assert.Equal({"issued 1 1", "returned 0 2"}, m_Client.IssueAndReturn(3003, 3004, 99390))
    End Sub

End Class

''' <summary>The return screen's model calls of the tests, made in the client's domain.</summary>
Public Class ReturnProductItemClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Issues the item to the family and records the issuance, then returns it as the return screen does;
    ''' answers, after each, the family's items currently issued and the warehouse's quantity on hand.
    ''' </summary>
    Public Function IssueAndReturn(WarehouseID As Integer, ItemID As Integer, FamilyID As Integer) As String()
        Dim state = Function(Label As String) String.Join(" ", Label, ProductItemIssuance.GetItemsCurrentlyIssued(FamilyID).Count,
                                                          Warehouse.GetWarehouse(WarehouseID).ProductInventories.Single(Function(p) p.ProductID = 3001).QuantityOnHand)
        Dim stock As Warehouse = Warehouse.GetWarehouse(WarehouseID)
        Dim issued = stock.IssueItemFromInventory(ItemID, 1, FamilyID, 0, Date.Today, Nothing)
        Dim issuance As New ProductItemIssuance With {.FamilyID = FamilyID, .ItemID = ItemID, .InventoryTransactionID = issued.ID, .IssuedDate = Date.Today}
        issuance.Save()
        Dim before = state("issued")

        Dim row = ProductItemIssuance.GetItemsCurrentlyIssued(FamilyID).Single()
        Dim returning = ProductItemIssuance.GetProductItemIssuance(row.ProductIssuanceID)
        Dim type As New Lookup.TransactionType With {.ID = InventoryTransaction.GetInventoryTransaction(returning.InventoryTransactionID).ctTransactionTypeID}
        stock.ReturnBreastPumpToInventory(type, Item.GetItem(row.ItemID), row.ItemQuantityIssued, False, Date.Today)
        returning.ActualReturnDate = Date.Today
        returning.Save()
        Return {before, state("returned")}
    End Function

End Class
