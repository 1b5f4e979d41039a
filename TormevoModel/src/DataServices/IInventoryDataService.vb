Namespace Tormevo.Model

    ''' <summary>
    ''' Inventory, outreach organizations and their sites.
    ''' </summary>
    <ServiceContract()>
    Public Interface IInventoryDataService

        ''' <summary>The physical address of the outreach organization site; Nothing when none.</summary>
        <OperationContract()>
        Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Address

        ' Food-benefit and M-O operations
        ''' <summary>The users assigned the role of that ID (at any location).</summary>
        <OperationContract()>
        Function GetAppUsersByRole(ID As Integer) As List(Of AppUser)

        <OperationContract()>
        Function GetInventoryTransactionByItemID(ItemID As Integer) As IList(Of InventoryTransaction)

        <OperationContract()>
        Function GetCurrentlyReservedFamilyID(ID As Integer) As Integer

        <OperationContract()>
        Function GetInventoryTransaction(ID As Integer) As InventoryTransaction

        <OperationContract()>
        Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer?, FromLocationWarehouseId As Integer?, StatusId As Integer?, Arg3 As Integer?, ProductTypeId As Integer?) As List(Of InventoryTransferRequestResult)

        <OperationContract()>
        Function GetAllMCHProductInventory() As List(Of MCHProductInventory)

        ''' <summary>Adds the product, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveProduct(Product As Product) As Integer

        ''' <summary>The inventory audit; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetInventoryAudit(InventoryAuditID As Integer) As InventoryAudit

        ''' <summary>Adds the inventory audit, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveInventoryAudit(InventoryAudit As InventoryAudit) As Integer

        ''' <summary>The item issuance of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetProductItemIssuance(ID As Integer) As ProductItemIssuance

        ''' <summary>Adds the item issuance, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveProductItemIssuance(Issuance As ProductItemIssuance) As Integer

        ''' <summary>The items issued to the family.</summary>
        <OperationContract()>
        Function GetProductItemIssuancesForFamily(FamilyID As Integer) As List(Of ProductItemIssuance)

        ''' <summary>The inventory items issued to the family and not returned.</summary>
        <OperationContract()>
        Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of ProductInventoryItemSearchResult)

        ''' <summary>The warehouse with its product inventories; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetWarehouse(ID As Integer) As Warehouse

        ''' <summary>The warehouse of the clinic, the local agency or the state agency given; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetWarehouseByLocation(ClinicID As Integer?, LocalAgencyID As Integer?, StateAgencyID As Integer?) As Warehouse

        ''' <summary>The product's inventories in the warehouses of the local agency's clinics.</summary>
        <OperationContract()>
        Function GetClinicProductInventories(LocalAgencyID As Integer, ProductID As Integer) As List(Of ProductInventory)

        ''' <summary>
        ''' Posts a transaction on the warehouse's stock of the product (or of the item's product):
        ''' changes on-hand and reserved quantities; Nothing, and no change, when on hand would go below zero.
        ''' </summary>
        <OperationContract()>
        Function PostInventoryTransaction(WarehouseID As Integer, ProductID As Integer, ItemID As Integer, OnHandChange As Integer, ReservedChange As Integer, ctTransactionTypeID As Integer, FamilyID As Integer) As InventoryTransaction

        ''' <summary>Stores the formula order of a formula-warehouse voucher with its lines (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveFormulaOrder(Order As FormulaOrder) As Integer

        ''' <summary>The stock item of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetItem(ID As Integer) As Item

        ''' <summary>The stock items of the product.</summary>
        <OperationContract()>
        Function GetItemsByProductID(ProductID As Integer) As List(Of Item)

        ''' <summary>The product types; the inactive ones only when asked.</summary>
        <OperationContract()>
        Function GetProductTypes(IncludeInactive As Boolean) As List(Of ProductType)

        ''' <summary>Stores the product type (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveProductType(Type As ProductType) As Integer

        ''' <summary>The transfer request with its product lines and items and its source warehouse; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetInventoryTransferRequest(ID As Integer) As InventoryTransferRequest

        ''' <summary>Stores the transfer request with its product lines and items (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveInventoryTransferRequest(Request As InventoryTransferRequest) As Integer

        ''' <summary>The product's food subcategory link, with the subcategory and its food category; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFoodSubcategoryProductByProductID(ProductID As Integer) As FoodSubcategoryProduct

        ''' <summary>Stores the product's subcategory link (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveFoodSubcategoryProduct(Link As FoodSubcategoryProduct) As Integer

        ''' <summary>The product's items at the warehouse, with their inventory status (only those in that status when given).</summary>
        <OperationContract()>
        Function GetProductInventoryItemSearchResults(WarehouseID As Integer, ProductID As Integer, InventoryStatusID As Integer?) As List(Of ProductInventoryItemSearchResult)

        ''' <summary>The warehouse's stock: one result per product, with the product's name and type and the warehouse's name.</summary>
        <OperationContract()>
        Function SearchProductInventory(WarehouseID As Integer) As List(Of ProductInventorySearchResult)

        ''' <summary>What that inventory transaction moved (item and units); Nothing when there is no such transaction.</summary>
        <OperationContract()>
        Function GetInventoryTransactionDetail(InventoryTransactionID As Integer) As InventoryTransactionDetail

        ''' <summary>Saves the inventory item (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveItem(Item As Item) As Integer

        ''' <summary>The serialized items held in that warehouse.</summary>
        <OperationContract()>
        Function GetItemsByWarehouseID(WarehouseID As Integer) As List(Of Item)

    End Interface

End Namespace
