Namespace Tormevo.Model

    ''' <summary>
    ''' Vendors, their suppliers, investigations, trainings and inventory audits.
    ''' </summary>
    <ServiceContract()>
    Public Interface IVendorDataService

        ''' <summary>The file content of the inventory audit report; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetInventoryAuditReportContentById(ID As Integer) As Byte()

        <OperationContract()>
        Function GetVendor(ID As Integer) As Vendor

        ''' <summary>The vendors whose WIC ID is VendorWicId or, with UseLike, contains it.</summary>
        <OperationContract()>
        Function SearchVendorByID(VendorWicId As String, UseLike As Boolean) As List(Of Vendor)

        <OperationContract()>
        Function GetVendorParentAll() As List(Of VendorParent)

        <OperationContract()>
        Function GetAllRepresentatives() As List(Of VendorRepresentative)

        ''' <summary>Creates or updates the vendor in the EBT system.</summary>
        <OperationContract()>
        Sub CreateOrUpdateVendorInEBT(Request As EBTUpdateVendorRequest)

        <OperationContract()>
        Function GetAllFoodBaskets() As List(Of FoodBasket)

        <OperationContract()>
        Function GetAllFoodBasketDetailsByFoodBasket(FoodBasketID As Integer) As List(Of FoodBasketDetail)

        <OperationContract()>
        Function GetInvestigation(ID As Integer) As Investigation

        <OperationContract()>
        Function GetVendorViolationsByInvestigation(InvestigationID As Integer) As List(Of VendorViolation)

        <OperationContract()>
        Function GetAllFormulaSuppliers() As List(Of FormulaSupplier)

        <OperationContract()>
        Function GetAllGrocerySuppliers() As List(Of GrocerySupplier)

        <OperationContract()>
        Function GetAllGeographicArea() As List(Of GeographicArea)

        ''' <summary>The vendor's WIC IDs; only those made from FromDate through ToDate when they are given.</summary>
        <OperationContract()>
        Function GetVendorWicIdHistory(VendorID As Integer, FromDate As Date?, ToDate As Date?) As List(Of VendorWICIdHistory)

        ''' <summary>The history row of that WIC ID; Nothing when no vendor had it.</summary>
        <OperationContract()>
        Function GetVendorWicIdHistoryByWicID(WicID As String) As VendorWICIdHistory

        <OperationContract()>
        Function SearchVendorTrainingHistory(Criteria As VendorTrainingHistorySearchCriteria) As List(Of VendorTrainingHistorySearchResult)

        ' b4: formula and grocery suppliers
        ''' <summary>The supplier of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFormulaSupplierByID(ID As Integer) As FormulaSupplier

        ''' <summary>Saves the supplier (a new one when ID is 0) and returns it as saved.</summary>
        <OperationContract()>
        Function InsertOrUpdateFormulaSupplier(Supplier As FormulaSupplier) As FormulaSupplier

        ''' <summary>The supplier of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetGrocerySupplierByID(ID As Integer) As GrocerySupplier

        ''' <summary>Saves the supplier (a new one when ID is 0) and returns it as saved.</summary>
        <OperationContract()>
        Function InsertOrUpdateGrocerySupplier(Supplier As GrocerySupplier) As GrocerySupplier

        ' b4: geographic areas
        ''' <summary>How many vendors are located in the area (by the zip code of their current physical address).</summary>
        <OperationContract()>
        Function GetNumberOfVendorsInGeographicArea(GeographicAreaID As Integer) As Integer

        ''' <summary>Saves the area with its definitions and returns it as saved.</summary>
        <OperationContract()>
        Function SaveGeographicArea(Area As GeographicArea) As GeographicArea

    End Interface

End Namespace
