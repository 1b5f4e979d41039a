''' <summary>
''' Stand-in for the inventory service: outreach organization sites' physical addresses kept in the store.
''' </summary>
Public Class InventoryService
    Implements IInventoryDataService

    Public Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Address Implements IInventoryDataService.GetOutreachOrganizationSitePhysicalAddress
        Dim address As Address = Nothing
        SitePhysicalAddresses.TryGetValue(OutreachOrganizationSiteID, address)
        Return address
    End Function

    ' Food-benefit and M-O operations
    Public Function GetAppUsersByRole(ID As Integer) As List(Of AppUser) Implements IInventoryDataService.GetAppUsersByRole
        ' The users who hold the role (ID) anywhere.
        Dim userIDs = Table(Of AppUserAppRoleClinic).Where(Function(a) a.AppRoleID = ID).Select(Function(a) a.AppUserID).ToList()
        Return Table(Of AppUser).Where(Function(u) userIDs.Contains(u.ID))
    End Function

    Public Function GetInventoryTransactionByItemID(ItemID As Integer) As IList(Of InventoryTransaction) Implements IInventoryDataService.GetInventoryTransactionByItemID
        ' The item's saved transactions, oldest first, each with its item and its type (by its type ID).
        Dim transactions = Table(Of InventoryTransaction).Where(Function(t) t.ItemID = ItemID)
        For Each transaction In transactions
            transaction.Item = Table(Of Item).Find(transaction.ItemID)
            If transaction.TransactionType Is Nothing Then transaction.TransactionType = New Lookup.TransactionType With {.ID = transaction.ctTransactionTypeID}
        Next
        Return transactions.OrderBy(Function(t) t.TransactionDatetime).ToList()
    End Function

    Public Function GetCurrentlyReservedFamilyID(ID As Integer) As Integer Implements IInventoryDataService.GetCurrentlyReservedFamilyID
        ' The family that still holds a reservation on the item (ID): its reservations outweigh their releases;
        ' the latest such family, 0 when there is none.
        Return Table(Of InventoryTransaction).Where(Function(t) t.ItemID = ID AndAlso t.FamilyID <> 0).GroupBy(Function(t) t.FamilyID).
            Where(Function(g) g.Sum(Function(t) t.ReservedChange) > 0).OrderByDescending(Function(g) g.Max(Function(t) t.ID)).Select(Function(g) g.Key).FirstOrDefault()
    End Function

    Public Function GetInventoryTransaction(ID As Integer) As InventoryTransaction Implements IInventoryDataService.GetInventoryTransaction
        Return Table(Of InventoryTransaction).Find(ID)
    End Function

    Public Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer?, FromLocationWarehouseId As Integer?, StatusId As Integer?, FamilyID As Integer?, ProductTypeId As Integer?) As List(Of InventoryTransferRequestResult) Implements IInventoryDataService.SearchInventoryTransferRequests
        ' The requests to and from the warehouses, in the status and of the product type (Nothing or 0: any);
        ' FamilyID, when given, is the family the request is for.
        Dim requests = Table(Of InventoryTransferRequest).Where(Function(r) (ToLocationWarehouseId.GetValueOrDefault() = 0 OrElse r.ToWarehouseID = ToLocationWarehouseId.Value) AndAlso
                                                                    (FromLocationWarehouseId.GetValueOrDefault() = 0 OrElse r.FromWarehouseID.GetValueOrDefault() = FromLocationWarehouseId.Value) AndAlso
                                                                    (StatusId.GetValueOrDefault() = 0 OrElse r.ctInventoryTransferRequestStatusID = StatusId.Value) AndAlso
                                                                    (ProductTypeId.GetValueOrDefault() = 0 OrElse r.ProductTypeID = ProductTypeId.Value) AndAlso (Not FamilyID.HasValue OrElse r.FamilyID = FamilyID.Value))
        For Each request In requests
            request.FromWarehouse = If(request.FromWarehouseID.HasValue, Table(Of Warehouse).Find(request.FromWarehouseID.Value), Nothing)
            If [Enum].IsDefined(GetType(InventoryTransferRequestStatus), request.ctInventoryTransferRequestStatusID) Then
                request.InventoryTransferRequestStatusName = Tormevo.Framework.ExtensionMethods.StringValue(CType(request.ctInventoryTransferRequestStatusID, InventoryTransferRequestStatus))
            End If
        Next
        Return requests.Select(Function(r) New InventoryTransferRequestResult With {.InventoryTransferRequest = r}).ToList()
    End Function

    Public Function GetAllMCHProductInventory() As List(Of MCHProductInventory) Implements IInventoryDataService.GetAllMCHProductInventory
        Return Table(Of MCHProductInventory).All()
    End Function

    Public Function SaveProduct(Product As Product) As Integer Implements IInventoryDataService.SaveProduct
        Return Table(Of Product).Save(Product)
    End Function

    Public Function GetInventoryAudit(InventoryAuditID As Integer) As InventoryAudit Implements IInventoryDataService.GetInventoryAudit
        Return Table(Of InventoryAudit).Find(InventoryAuditID)
    End Function

    Public Function SaveInventoryAudit(InventoryAudit As InventoryAudit) As Integer Implements IInventoryDataService.SaveInventoryAudit
        Return Table(Of InventoryAudit).Save(InventoryAudit)
    End Function

    Public Function SaveProductItemIssuance(Issuance As ProductItemIssuance) As Integer Implements IInventoryDataService.SaveProductItemIssuance
        Return Table(Of ProductItemIssuance).Save(Issuance)
    End Function

    Public Function GetProductItemIssuance(ID As Integer) As ProductItemIssuance Implements IInventoryDataService.GetProductItemIssuance
        Return Table(Of ProductItemIssuance).Find(ID)
    End Function

    Public Function GetProductItemIssuancesForFamily(FamilyID As Integer) As List(Of ProductItemIssuance) Implements IInventoryDataService.GetProductItemIssuancesForFamily
        Return Table(Of ProductItemIssuance).Where(Function(i) i.FamilyID = FamilyID)
    End Function

    Public Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of ProductInventoryItemSearchResult) Implements IInventoryDataService.GetItemsCurrentlyIssued
        Return Table(Of ProductItemIssuance).Where(Function(i) i.FamilyID = FamilyID AndAlso Not i.ActualReturnDate.HasValue).Select(Function(i)
            Dim item = Table(Of Item).Find(i.ItemID)
            Return New ProductInventoryItemSearchResult With {.ItemID = i.ItemID, .ProductIssuanceID = i.ID, .ItemQuantityIssued = 1,
                .ItemName = item?.Name, .ProductID = If(item?.Product IsNot Nothing, item.Product.ID, 0)}
        End Function).ToList()
    End Function

    Public Function GetWarehouse(ID As Integer) As Warehouse Implements IInventoryDataService.GetWarehouse
        Return WithInventories(Table(Of Warehouse).Find(ID))
    End Function

    Public Function GetWarehouseByLocation(ClinicID As Integer?, LocalAgencyID As Integer?, StateAgencyID As Integer?) As Warehouse Implements IInventoryDataService.GetWarehouseByLocation
        Return WithInventories(Table(Of Warehouse).Where(Function(w) If(ClinicID.HasValue, Nullable.Equals(w.ClinicID, ClinicID),
            If(LocalAgencyID.HasValue, Not w.ClinicID.HasValue AndAlso Nullable.Equals(w.LocalAgencyID, LocalAgencyID),
               Not w.ClinicID.HasValue AndAlso Not w.LocalAgencyID.HasValue AndAlso Nullable.Equals(w.StateAgencyID, StateAgencyID)))).FirstOrDefault())
    End Function

    Public Function GetClinicProductInventories(LocalAgencyID As Integer, ProductID As Integer) As List(Of ProductInventory) Implements IInventoryDataService.GetClinicProductInventories
        ' A clinic's warehouse belongs to its clinic's local agency when it names none itself (the seeded one names only its clinic).
        Dim clinicWarehouses = Table(Of Warehouse).Where(Function(w) w.ClinicID.HasValue AndAlso Nullable.Equals(If(w.LocalAgencyID, Table(Of Clinic).Find(w.ClinicID.Value)?.LocalAgencyID), LocalAgencyID))
        Return Table(Of ProductInventory).Where(Function(p) p.ProductID = ProductID AndAlso clinicWarehouses.Any(Function(w) w.ID = p.WarehouseID)).
            Select(Function(p) New ProductInventory With {.ID = p.ID, .ProductID = p.ProductID, .WarehouseID = p.WarehouseID, .QuantityOnHand = p.QuantityOnHand,
                .QuantityReserved = p.QuantityReserved, .Warehouse = clinicWarehouses.First(Function(w) w.ID = p.WarehouseID)}).ToList()
    End Function

    Public Function PostInventoryTransaction(WarehouseID As Integer, ProductID As Integer, ItemID As Integer, OnHandChange As Integer, ReservedChange As Integer, ctTransactionTypeID As Integer, FamilyID As Integer) As InventoryTransaction Implements IInventoryDataService.PostInventoryTransaction
        If ItemID <> 0 Then ProductID = If(Table(Of Item).Find(ItemID)?.ProductID, ProductID)
        Dim stock = Table(Of ProductInventory).Where(Function(p) p.WarehouseID = WarehouseID AndAlso p.ProductID = ProductID).FirstOrDefault()
        If stock Is Nothing Then stock = New ProductInventory With {.WarehouseID = WarehouseID, .ProductID = ProductID}
        If stock.QuantityOnHand + OnHandChange < 0 Then Return Nothing
        stock.QuantityOnHand += OnHandChange
        stock.QuantityReserved += ReservedChange
        Table(Of ProductInventory).Save(stock)
        ' An item put on hand is in this warehouse from now on.
        Dim moved = If(ItemID <> 0 AndAlso OnHandChange > 0, Table(Of Item).Find(ItemID), Nothing)
        If moved IsNot Nothing Then
            moved.WarehouseID = WarehouseID
            Table(Of Item).Save(moved)
        End If
        Dim posted As New InventoryTransaction With {.ItemID = ItemID, .WarehouseID = WarehouseID, .ctTransactionTypeID = ctTransactionTypeID, .TransactionDatetime = Date.Now, .FamilyID = FamilyID, .ReservedChange = ReservedChange, .Quantity = OnHandChange}
        Table(Of InventoryTransaction).Save(posted)
        Return posted
    End Function

    Public Function SaveFormulaOrder(Order As FormulaOrder) As Integer Implements IInventoryDataService.SaveFormulaOrder
        Return Table(Of FormulaOrder).Save(Order)
    End Function

    ''' <summary>The warehouse (a copy) with its product inventories; Nothing stays Nothing.</summary>
    Private Shared Function WithInventories(Found As Warehouse) As Warehouse
        If Found Is Nothing Then Return Nothing
        Return New Warehouse With {.ID = Found.ID, .Name = Found.Name, .ClinicID = Found.ClinicID, .LocalAgencyID = Found.LocalAgencyID,
            .StateAgencyID = Found.StateAgencyID, .ProductInventories = Table(Of ProductInventory).Where(Function(p) p.WarehouseID = Found.ID)}
    End Function

    Public Function GetItem(ID As Integer) As Item Implements IInventoryDataService.GetItem
        Return Table(Of Item).Find(ID)
    End Function

    Public Function GetItemsByProductID(ProductID As Integer) As List(Of Item) Implements IInventoryDataService.GetItemsByProductID
        Return Table(Of Item).Where(Function(i) i.ProductID = ProductID)
    End Function

    Public Function GetProductTypes(IncludeInactive As Boolean) As List(Of ProductType) Implements IInventoryDataService.GetProductTypes
        Return Table(Of ProductType).Where(Function(t) IncludeInactive OrElse t.IsActive)
    End Function

    Public Function SaveProductType(Type As ProductType) As Integer Implements IInventoryDataService.SaveProductType
        Return Table(Of ProductType).Save(Type)
    End Function

    Public Function GetInventoryTransferRequest(ID As Integer) As InventoryTransferRequest Implements IInventoryDataService.GetInventoryTransferRequest
        Dim request As InventoryTransferRequest = Table(Of InventoryTransferRequest).Find(ID)
        If request Is Nothing Then Return Nothing
        If request.FromWarehouseID.HasValue Then request.FromWarehouse = Table(Of Warehouse).Find(request.FromWarehouseID.Value)
        If [Enum].IsDefined(GetType(InventoryTransferRequestStatus), request.ctInventoryTransferRequestStatusID) Then
            request.InventoryTransferRequestStatusName = Tormevo.Framework.ExtensionMethods.StringValue(CType(request.ctInventoryTransferRequestStatusID, InventoryTransferRequestStatus))
        End If
        Return request
    End Function

    Public Function SaveInventoryTransferRequest(Request As InventoryTransferRequest) As Integer Implements IInventoryDataService.SaveInventoryTransferRequest
        For Each line In Request.InventoryTransferRequestProducts
            For Each item In line.InventoryTransferRequestItems
                Table(Of InventoryTransferRequestItem).Save(item)
            Next
            Table(Of InventoryTransferRequestProduct).Save(line)
        Next
        Return Table(Of InventoryTransferRequest).Save(Request)
    End Function

    Public Function GetFoodSubcategoryProductByProductID(ProductID As Integer) As FoodSubcategoryProduct Implements IInventoryDataService.GetFoodSubcategoryProductByProductID
        Dim link = Table(Of FoodSubcategoryProduct).Where(Function(l) l.ProductID = ProductID).FirstOrDefault()
        If link Is Nothing Then Return Nothing
        link.FoodSubcategory = Table(Of FoodSubcategory).Find(link.FoodSubcategoryID)
        If link.FoodSubcategory IsNot Nothing Then link.FoodSubcategory.FoodCategory = Table(Of FoodCategory).Find(link.FoodSubcategory.FoodCategoryID)
        Return link
    End Function

    Public Function SaveFoodSubcategoryProduct(Link As FoodSubcategoryProduct) As Integer Implements IInventoryDataService.SaveFoodSubcategoryProduct
        Return Table(Of FoodSubcategoryProduct).Save(Link)
    End Function

    Public Function GetProductInventoryItemSearchResults(WarehouseID As Integer, ProductID As Integer, InventoryStatusID As Integer?) As List(Of ProductInventoryItemSearchResult) Implements IInventoryDataService.GetProductInventoryItemSearchResults
        Dim product = Table(Of Product).Find(ProductID)
        Dim type = If(product Is Nothing, Nothing, Table(Of ProductType).Find(product.ProductTypeID))
        ' Each saved item is one unit of the product: one row of quantity 1.
        Return Table(Of Item).Where(Function(i) i.ProductID = ProductID AndAlso i.WarehouseID.GetValueOrDefault() = WarehouseID AndAlso (Not InventoryStatusID.HasValue OrElse i.InventoryStatusID = InventoryStatusID.Value)).
            Select(Function(i) New ProductInventoryItemSearchResult With {.ItemID = i.ID, .ItemName = i.Name, .WICSerialNumber = i.WICSerialNumber, .ManufacturerSerialNumber = i.ManufacturerSerialNumber,
                                                                          .ManufacturerExpirationDate = i.ManufacturerExpirationDate, .InventoryStatusID = i.InventoryStatusID, .InventoryStatusDate = i.InventoryStatusDate,
                                                                          .InventoryStatusQuantity = 1, .ProductID = i.ProductID, .IsSerialized = type IsNot Nothing AndAlso type.IsSerialized}).ToList()
    End Function

    Public Function SearchProductInventory(WarehouseID As Integer) As List(Of ProductInventorySearchResult) Implements IInventoryDataService.SearchProductInventory
        Dim location = Table(Of Warehouse).Find(WarehouseID)
        Return Table(Of ProductInventory).Where(Function(p) p.WarehouseID = WarehouseID).Select(
            Function(p)
                Dim product = Table(Of Product).Find(p.ProductID)
                Dim type = If(product Is Nothing, Nothing, Table(Of ProductType).Find(product.ProductTypeID))
                Return New ProductInventorySearchResult With {.ID = p.ID, .ProductID = p.ProductID, .WarehouseID = WarehouseID, .QuantityOnHand = p.QuantityOnHand,
                    .QuantityReserved = p.QuantityReserved, .ProductName = product?.Name, .ReorderPoint = If(product?.ReorderPoint, 0), .ProductManufacturerModel = product?.ManufacturerModel,
                    .ProductProductTypeName = type?.Name, .ProductProductTypeIsSerialized = (type IsNot Nothing AndAlso type.IsSerialized).ToString(), .LocationName = location?.Name}
            End Function).ToList()
    End Function

    Public Function GetInventoryTransactionDetail(InventoryTransactionID As Integer) As InventoryTransactionDetail Implements IInventoryDataService.GetInventoryTransactionDetail
        Dim posted = Table(Of InventoryTransaction).Find(InventoryTransactionID)
        If posted Is Nothing Then Return Nothing
        Return New InventoryTransactionDetail With {.ID = posted.ID, .InventoryTransactionID = posted.ID, .ItemID = posted.ItemID, .Quantity = Math.Abs(posted.Quantity)}
    End Function

    Public Function SaveItem(Item As Item) As Integer Implements IInventoryDataService.SaveItem
        Return Table(Of Item).Save(Item)
    End Function

    Public Function GetItemsByWarehouseID(WarehouseID As Integer) As List(Of Item) Implements IInventoryDataService.GetItemsByWarehouseID
        Return Table(Of Item).Where(Function(i) i.WarehouseID.HasValue AndAlso i.WarehouseID.Value = WarehouseID)
    End Function

End Class
