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

End Class
