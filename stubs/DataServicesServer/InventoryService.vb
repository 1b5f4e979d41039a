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

    ' b6: food-benefit and M-O operations
    Public Function GetAppUsersByRole(ID As Integer) As Object Implements IInventoryDataService.GetAppUsersByRole
        Throw Lacks("InventorySurvey data behind GetAppUsersByRole")
    End Function

    Public Function GetInventoryTransactionByItemID(ItemID As Integer) As IList(Of InventoryTransaction) Implements IInventoryDataService.GetInventoryTransactionByItemID
        Throw Lacks("InventoryTransaction data behind GetInventoryTransactionByItemID")
    End Function

    Public Function GetCurrentlyReservedFamilyID(ID As Integer) As Object Implements IInventoryDataService.GetCurrentlyReservedFamilyID
        Throw Lacks("InventoryTransaction data behind GetCurrentlyReservedFamilyID")
    End Function

    Public Function GetInventoryTransaction(ID As Integer) As InventoryTransaction Implements IInventoryDataService.GetInventoryTransaction
        Return Table(Of InventoryTransaction).Find(CInt(ID))
    End Function

    Public Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer, FromLocationWarehouseId As Integer, StatusId As Integer, Arg3 As Integer?, ProductTypeId As Integer) As List(Of InventoryTransferRequestResult) Implements IInventoryDataService.SearchInventoryTransferRequests
        Throw Lacks("InventoryTransferRequest data behind SearchInventoryTransferRequests")
    End Function

    Public Function GetAllMCHProductInventory() As Object Implements IInventoryDataService.GetAllMCHProductInventory
        Throw Lacks("MCHProductInventory data behind GetAllMCHProductInventory")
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

    ' b1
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

    ' ==r6==
    Public Function GetProductTypes(IncludeInactive As Boolean) As List(Of ProductType) Implements IInventoryDataService.GetProductTypes
        Return Table(Of ProductType).Where(Function(t) IncludeInactive OrElse t.IsActive)
    End Function

    Public Function SaveProductType(Type As ProductType) As Integer Implements IInventoryDataService.SaveProductType
        Return Table(Of ProductType).Save(Type)
    End Function

End Class
