Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the inventory data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class InventoryDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IInventoryDataService)
        Implements Model.IInventoryDataService

        ''' <summary>
        ''' Takes no arguments, so every instance is built the same way: the service name is fixed
        ''' here and is not chosen by the caller.
        ''' </summary>
        Public Sub New()
            ' Hands the fixed name "InventoryService" to the base constructor. The Service
            ' property that each method below calls comes from DataServiceWrapperBase, so changing
            ' this string changes what every call in this class goes to.
            MyBase.New("InventoryService")
        End Sub

        Public Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Model.Address Implements Model.IInventoryDataService.GetOutreachOrganizationSitePhysicalAddress
            ' Each method forwards its arguments unchanged to Service and returns the reply as it
            ' is. Nothing is checked, converted, cached or retried here, so a Nothing result or an
            ' error thrown by the service reaches the caller directly.
            Return Service.GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID)
        End Function

        ' Food-benefit and M-O operations
        Public Function GetAppUsersByRole(ID As Integer) As List(Of Model.AppUser) Implements Model.IInventoryDataService.GetAppUsersByRole
            ' Unlike the lookups kept in In_MemoryDb, nothing read here is kept, so two calls with
            ' the same ID each go to the service.
            Return Service.GetAppUsersByRole(ID)
        End Function

        Public Function GetInventoryTransactionByItemID(ItemID As Integer) As IList(Of Model.InventoryTransaction) Implements Model.IInventoryDataService.GetInventoryTransactionByItemID
            ' Returns IList rather than List, matching the interface member it implements. A
            ' caller that needs List members must convert the result itself.
            Return Service.GetInventoryTransactionByItemID(ItemID)
        End Function

        Public Function GetCurrentlyReservedFamilyID(ID As Integer) As Integer Implements Model.IInventoryDataService.GetCurrentlyReservedFamilyID
            ' The Integer comes back exactly as the service gives it. This wrapper gives no
            ' special meaning to zero or to any other value.
            Return Service.GetCurrentlyReservedFamilyID(ID)
        End Function

        Public Function GetInventoryTransaction(ID As Integer) As Model.InventoryTransaction Implements Model.IInventoryDataService.GetInventoryTransaction
            Return Service.GetInventoryTransaction(ID)
        End Function

        Public Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer?, FromLocationWarehouseId As Integer?, StatusId As Integer?, FamilyID As Integer?, ProductTypeId As Integer?) As List(Of Model.InventoryTransferRequestResult) Implements Model.IInventoryDataService.SearchInventoryTransferRequests
            ' All five filters are nullable and are forwarded even when they are Nothing, so the
            ' service alone decides how a missing filter affects the search. They share one type,
            ' so swapping two of them at a call site still compiles but sends each filter to the
            ' wrong parameter.
            Return Service.SearchInventoryTransferRequests(ToLocationWarehouseId, FromLocationWarehouseId, StatusId, FamilyID, ProductTypeId)
        End Function

        Public Function GetAllMCHProductInventory() As List(Of Model.MCHProductInventory) Implements Model.IInventoryDataService.GetAllMCHProductInventory
            Return Service.GetAllMCHProductInventory()
        End Function

        Public Function SaveProduct(Product As Model.Product) As Integer Implements Model.IInventoryDataService.SaveProduct
            ' Returns the service's Integer unchanged. The wrapper itself writes nothing back into
            ' the Product that was passed in.
            Return Service.SaveProduct(Product)
        End Function

        Public Function GetInventoryAudit(InventoryAuditID As Integer) As Model.InventoryAudit Implements Model.IInventoryDataService.GetInventoryAudit
            Return Service.GetInventoryAudit(InventoryAuditID)
        End Function

        Public Function SaveInventoryAudit(InventoryAudit As Model.InventoryAudit) As Integer Implements Model.IInventoryDataService.SaveInventoryAudit
            ' As with the other Save calls, the object is sent as the caller built it, and the
            ' wrapper adds no validation before the call.
            Return Service.SaveInventoryAudit(InventoryAudit)
        End Function

        Public Function SaveProductItemIssuance(Issuance As Model.ProductItemIssuance) As Integer Implements Model.IInventoryDataService.SaveProductItemIssuance
            Return Service.SaveProductItemIssuance(Issuance)
        End Function

        Public Function GetProductItemIssuance(ID As Integer) As Model.ProductItemIssuance Implements Model.IInventoryDataService.GetProductItemIssuance
            Return Service.GetProductItemIssuance(ID)
        End Function

        Public Function GetProductItemIssuancesForFamily(FamilyID As Integer) As List(Of Model.ProductItemIssuance) Implements Model.IInventoryDataService.GetProductItemIssuancesForFamily
            Return Service.GetProductItemIssuancesForFamily(FamilyID)
        End Function

        Public Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of Model.ProductInventoryItemSearchResult) Implements Model.IInventoryDataService.GetItemsCurrentlyIssued
            Return Service.GetItemsCurrentlyIssued(FamilyID)
        End Function

        Public Function GetWarehouse(ID As Integer) As Model.Warehouse Implements Model.IInventoryDataService.GetWarehouse
            Return Service.GetWarehouse(ID)
        End Function

        Public Function GetWarehouseByLocation(ClinicID As Integer?, LocalAgencyID As Integer?, StateAgencyID As Integer?) As Model.Warehouse Implements Model.IInventoryDataService.GetWarehouseByLocation
            ' The three nullable location IDs are forwarded as given. Which combination of them
            ' selects a warehouse is decided by the service, not here.
            Return Service.GetWarehouseByLocation(ClinicID, LocalAgencyID, StateAgencyID)
        End Function

        Public Function GetClinicProductInventories(LocalAgencyID As Integer, ProductID As Integer) As List(Of Model.ProductInventory) Implements Model.IInventoryDataService.GetClinicProductInventories
            ' Both IDs are required Integers. A zero or an unknown ID is still sent, and whatever
            ' list comes back is returned.
            Return Service.GetClinicProductInventories(LocalAgencyID, ProductID)
        End Function

        Public Function PostInventoryTransaction(WarehouseID As Integer, ProductID As Integer, ItemID As Integer, OnHandChange As Integer, ReservedChange As Integer, ctTransactionTypeID As Integer, FamilyID As Integer) As Model.InventoryTransaction Implements Model.IInventoryDataService.PostInventoryTransaction
            ' Forwards the seven Integers in the same order the interface declares them. Because
            ' they all share one type, a call site that mixes up WarehouseID, ProductID and ItemID
            ' still compiles, so keep the order matched. OnHandChange and ReservedChange go
            ' through with the sign the caller gave them, including zero.
            Return Service.PostInventoryTransaction(WarehouseID, ProductID, ItemID, OnHandChange, ReservedChange, ctTransactionTypeID, FamilyID)
        End Function

        Public Function SaveFormulaOrder(Order As Model.FormulaOrder) As Integer Implements Model.IInventoryDataService.SaveFormulaOrder
            Return Service.SaveFormulaOrder(Order)
        End Function

        Public Function GetItem(ID As Integer) As Model.Item Implements Model.IInventoryDataService.GetItem
            Return Service.GetItem(ID)
        End Function

        Public Function GetItemsByProductID(ProductID As Integer) As List(Of Model.Item) Implements Model.IInventoryDataService.GetItemsByProductID
            Return Service.GetItemsByProductID(ProductID)
        End Function

        Public Function GetProductTypes(IncludeInactive As Boolean) As List(Of Model.ProductType) Implements Model.IInventoryDataService.GetProductTypes
            ' IncludeInactive is forwarded as it is. The wrapper does no filtering of its own on
            ' the returned types.
            Return Service.GetProductTypes(IncludeInactive)
        End Function

        Public Function SaveProductType(Type As Model.ProductType) As Integer Implements Model.IInventoryDataService.SaveProductType
            Return Service.SaveProductType(Type)
        End Function

        Public Function GetInventoryTransferRequest(ID As Integer) As Model.InventoryTransferRequest Implements Model.IInventoryDataService.GetInventoryTransferRequest
            Return Service.GetInventoryTransferRequest(ID)
        End Function

        Public Function SaveInventoryTransferRequest(Request As Model.InventoryTransferRequest) As Integer Implements Model.IInventoryDataService.SaveInventoryTransferRequest
            ' The request object is sent whole. Any status it carries is passed to the service
            ' without being checked here.
            Return Service.SaveInventoryTransferRequest(Request)
        End Function

        Public Function GetFoodSubcategoryProductByProductID(ProductID As Integer) As Model.FoodSubcategoryProduct Implements Model.IInventoryDataService.GetFoodSubcategoryProductByProductID
            Return Service.GetFoodSubcategoryProductByProductID(ProductID)
        End Function

        Public Function SaveFoodSubcategoryProduct(Link As Model.FoodSubcategoryProduct) As Integer Implements Model.IInventoryDataService.SaveFoodSubcategoryProduct
            Return Service.SaveFoodSubcategoryProduct(Link)
        End Function

        Public Function GetProductInventoryItemSearchResults(WarehouseID As Integer, ProductID As Integer, InventoryStatusID As Integer?) As List(Of Model.ProductInventoryItemSearchResult) Implements Model.IInventoryDataService.GetProductInventoryItemSearchResults
            ' InventoryStatusID is nullable while WarehouseID and ProductID are not, so the status
            ' is the only filter a caller can leave out.
            Return Service.GetProductInventoryItemSearchResults(WarehouseID, ProductID, InventoryStatusID)
        End Function

        Public Function SearchProductInventory(WarehouseID As Integer) As List(Of Model.ProductInventorySearchResult) Implements Model.IInventoryDataService.SearchProductInventory
            ' Only the warehouse narrows this search. Every other condition applied to the result
            ' comes from the service.
            Return Service.SearchProductInventory(WarehouseID)
        End Function

        Public Function GetInventoryTransactionDetail(InventoryTransactionID As Integer) As Model.InventoryTransactionDetail Implements Model.IInventoryDataService.GetInventoryTransactionDetail
            ' Takes the same kind of ID as GetInventoryTransaction but calls a separate service
            ' member. The two results are distinct model types.
            Return Service.GetInventoryTransactionDetail(InventoryTransactionID)
        End Function

        Public Function SaveItem(Item As Model.Item) As Integer Implements Model.IInventoryDataService.SaveItem
            Return Service.SaveItem(Item)
        End Function

        Public Function GetItemsByWarehouseID(WarehouseID As Integer) As List(Of Model.Item) Implements Model.IInventoryDataService.GetItemsByWarehouseID
            ' Like every list returned by this class, the result is not replaced when empty or
            ' Nothing, unlike Load in In_MemoryDb, which substitutes an empty list for a Nothing
            ' reply.
            Return Service.GetItemsByWarehouseID(WarehouseID)
        End Function

    End Class

End Namespace
