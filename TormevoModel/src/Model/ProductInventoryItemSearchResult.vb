Namespace Tormevo.Model
    ''' <summary>
    ''' Product Inventory Item Search Result record, as the view models read it.
    ''' </summary>
    Public Class ProductInventoryItemSearchResult
        ''' <summary>
        ''' One inventory item of a product at a warehouse. ProductInventorySearchResult.GetItems
        ''' and ProductItemIssuance.GetItemsCurrentlyIssued return lists of these.
        ''' </summary>
        Public Property WarehouseItemInventoryStatus_ID As Integer
        Public Property ItemID As Integer
        Public Property ItemName As String
        Public Property WICSerialNumber As String
        Public Property ManufacturerSerialNumber As String
        Public Property ManufacturerExpirationDate As Date
        ''' <summary>
        ''' GetItems filters the items on this status when it is given one.
        ''' </summary>
        Public Property InventoryStatusID As Integer
        Public Property InventoryStatusDate As Date
        Public Property InventoryStatusQuantity As Integer
        Public Property IsProductItemChecked As Boolean
        Public Property ProductIssuanceID As Integer
        Public Property ItemQuantityIssued As Integer
        Public Property ExpectedReturnDate As Date
        Public Property ProductID As Integer
        Public Property InventoryStatusName As String
        ''' <summary>
        ''' CreateProductInventorySearchResultFromMe passes this on as text through
        ''' Boolean.ToString, so it becomes "True" or "False".
        ''' </summary>
        Public Property IsSerialized As Boolean

        ''' <summary>A product search result for the item's product (its ID is the item's).</summary>
        Public Function CreateProductInventorySearchResultFromMe() As ProductInventorySearchResult
            ' Only ID (the ItemID), ProductID, ProductName, the serialized text and the item list
            ' are set. WarehouseID, the quantities and LocationName keep their defaults (0 or
            ' Nothing), and ItemSearchResults holds this same object.
            Return New ProductInventorySearchResult With {.ID = ItemID, .ProductID = ProductID, .ProductName = ItemName,
                                                         .ProductProductTypeIsSerialized = IsSerialized.ToString(),
                                                         .ItemSearchResults = New List(Of ProductInventoryItemSearchResult) From {Me}}
        End Function
    End Class
End Namespace
