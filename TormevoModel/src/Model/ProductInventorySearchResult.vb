Namespace Tormevo.Model
    ''' <summary>
    ''' Product Inventory Search Result record, as the view models read it.
    ''' </summary>
    Public Class ProductInventorySearchResult
        Inherits ModelBase

        Public Property ItemSearchResults As List(Of ProductInventoryItemSearchResult)
        Public Property ProductProductTypeIsSerialized As String
        Public Property ProductProductTypeName As String
        Public Property ProductName As String
        Public Property WarehouseID As Integer
        Public Property QuantityOnHand As Integer
        Public Property QuantityOnOrder As Integer
        Public Property ReorderPoint As Integer
        Public Property QuantityReserved As Integer
        Public Property ProductID As Integer
        Public Property LocationName As String

        ''' <summary>The manufacturer and model of the product, as shown.</summary>
        Public Property ProductManufacturerModel As String

        ''' <summary>The warehouse's stock, one result per product; GetItems reads each one's items.</summary>
        Public Shared Function SearchWarehouseInventory(WarehouseID As Integer) As List(Of ProductInventorySearchResult)
            Return DataServicesFactory.GetInventoryDataservice().SearchProductInventory(WarehouseID)
        End Function

        ''' <summary>Reads the product's items at the warehouse (those in that inventory status, any when Nothing) into ItemSearchResults.</summary>
        Public Sub GetItems(InventoryStatusID As Integer?)
            ItemSearchResults = DataServicesFactory.GetInventoryDataservice().GetProductInventoryItemSearchResults(WarehouseID, ProductID, InventoryStatusID)
        End Sub
    End Class
End Namespace
