Namespace Tormevo.Model
    ''' <summary>
    ''' Item record, as the view models read it.
    ''' </summary>
    Public Class Item
        Inherits ModelBase

        Public Property ProductType As ProductType
        Public Property Product As Product
        Public Property Name As String
        Public Property ProductID As Integer
        Public Property WICSerialNumber As String
        Public Property ManufacturerSerialNumber As String
        Public Property ManufacturerBatchInformation As String
        Public Property ManufacturerExpirationDate As Date
        Public Property ItemID As Integer
        Public Property FICreationStatusID As Integer
        Public Property PrintDate As Date
        Public Property SignatureID As Integer
        Public Property SignatureParentGuardianCareTakerID As Integer
        Public Property SignatureProxyID As Integer
        Public Property SerialNumber As String

        Public Shared Function GetItem(ID As Integer) As Item
            Return DataServicesFactory.GetInventoryDataservice().GetItem(ID)
        End Function

        ''' <summary>The stock items of the product.</summary>
        Public Shared Function GetItems(ProductID As Integer) As List(Of Item)
            Return DataServicesFactory.GetInventoryDataservice().GetItemsByProductID(ProductID)
        End Function

        ''' <summary>The product's item bearing that serial number (the WIC or the manufacturer's); Nothing when none does.</summary>
        Public Shared Function GetItembySerialNumber(SerialNumber As String, ProductID As Integer) As Item
            Return GetItems(ProductID).FirstOrDefault(Function(i) i.HasSerialNumber(SerialNumber))
        End Function

        ''' <summary>The item bearing that serial number among the products of that type; Nothing when none does.</summary>
        Public Shared Function GetItemByProductType(SerialNumber As String, ProductTypeID As Integer) As Item
            Return Product.GetProducts(ProductTypeID).SelectMany(Function(p) GetItems(p.ID)).FirstOrDefault(Function(i) i.HasSerialNumber(SerialNumber))
        End Function

        Private Function HasSerialNumber(Number As String) As Boolean
            Return Not String.IsNullOrEmpty(Number) AndAlso (Number = SerialNumber OrElse Number = WICSerialNumber OrElse Number = ManufacturerSerialNumber)
        End Function
        ''' <summary>Adds the item, or updates it when it has an ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataservice().SaveItem(Me)
        End Sub


        ''' <summary>The warehouse holding the serialized item; Nothing once it has been issued.</summary>
        Public Property WarehouseID As Integer?
        ''' <summary>The item is held back for an issuance in progress (a farmers' market booklet waiting for its signature).</summary>
        Public Property IsReserved As Boolean

        ''' <summary>The farmers' market booklets (items of farmers' market products) held in the warehouse, reserved or not.</summary>
        Public Shared Function GetAllAvailableFarmersMarketBookletSerialNumbers(WarehouseID As Integer) As List(Of Item)
            Dim bookletProductIDs = Product.GetProducts(ProductTypeEnum.FarmersMarket).Select(Function(p) p.ID).ToList()
            Return DataServicesFactory.GetInventoryDataservice().GetItemsByWarehouseID(WarehouseID).
                Where(Function(i) bookletProductIDs.Contains(i.ProductID)).OrderBy(Function(i) i.WICSerialNumber).ThenBy(Function(i) i.ID).ToList()
        End Function

        ''' <summary>
        ''' Reserves up to Count of the warehouse's farmers' market booklets not reserved yet (in serial
        ''' number order) and returns them; fewer come back when the warehouse holds fewer.
        ''' </summary>
        Public Shared Function GetAvailableSerialNumbersCount(WarehouseID As Integer, Count As Integer) As List(Of Item)
            Dim reserved = GetAllAvailableFarmersMarketBookletSerialNumbers(WarehouseID).Where(Function(i) Not i.IsReserved).Take(Math.Max(Count, 0)).ToList()
            For Each booklet In reserved
                booklet.IsReserved = True
                booklet.Save()
            Next
            Return reserved
        End Function

        ''' <summary>The booklets were handed out: their reservation ends and they leave the warehouse.</summary>
        Public Shared Sub LowerWarehouseReservationCounts(WarehouseID As Integer, Items As List(Of Item))
            For Each booklet In If(Items, New List(Of Item)).Where(Function(i) i IsNot Nothing)
                booklet.IsReserved = False
                booklet.WarehouseID = Nothing
                booklet.Save()
            Next
        End Sub

        ''' <summary>The booklets were not handed out: they go back to the warehouse unreserved.</summary>
        Public Shared Sub ReturnWarehouseSerializedItems(WarehouseID As Integer, Items As List(Of Item))
            For Each booklet In If(Items, New List(Of Item)).Where(Function(i) i IsNot Nothing)
                booklet.IsReserved = False
                booklet.WarehouseID = WarehouseID
                booklet.Save()
            Next
        End Sub


        ''' <summary>The item's current inventory status.</summary>
        Public Property InventoryStatusID As Integer

        ''' <summary>When the item took its current inventory status.</summary>
        Public Property InventoryStatusDate As Date
    End Class
End Namespace
