Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the vendor data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class VendorDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IVendorDataService)
        Implements Model.IVendorDataService

        Public Sub New()
            MyBase.New("VendorService")
        End Sub

        Public Function GetInventoryAuditReportContentById(ID As Integer) As Byte() Implements Model.IVendorDataService.GetInventoryAuditReportContentById
            Return Service.GetInventoryAuditReportContentById(ID)
        End Function

        Public Function GetVendor(ID As Integer) As Model.Vendor Implements Model.IVendorDataService.GetVendor
            Return Service.GetVendor(ID)
        End Function

        Public Function SearchVendorByID(VendorWicId As String, UseLike As Boolean) As List(Of Model.Vendor) Implements Model.IVendorDataService.SearchVendorByID
            Return Service.SearchVendorByID(VendorWicId, UseLike)
        End Function

        Public Function GetVendorParentAll() As List(Of Model.VendorParent) Implements Model.IVendorDataService.GetVendorParentAll
            Return Service.GetVendorParentAll()
        End Function

        Public Function GetAllRepresentatives() As List(Of Model.VendorRepresentative) Implements Model.IVendorDataService.GetAllRepresentatives
            Return Service.GetAllRepresentatives()
        End Function

        Public Sub CreateOrUpdateVendorInEBT(Request As Model.EBTUpdateVendorRequest) Implements Model.IVendorDataService.CreateOrUpdateVendorInEBT
            Service.CreateOrUpdateVendorInEBT(Request)
        End Sub

        Public Function GetAllFoodBaskets() As List(Of Model.FoodBasket) Implements Model.IVendorDataService.GetAllFoodBaskets
            Return Service.GetAllFoodBaskets()
        End Function

        Public Function GetAllFoodBasketDetailsByFoodBasket(FoodBasketID As Integer) As List(Of Model.FoodBasketDetail) Implements Model.IVendorDataService.GetAllFoodBasketDetailsByFoodBasket
            Return Service.GetAllFoodBasketDetailsByFoodBasket(FoodBasketID)
        End Function

        Public Function GetInvestigation(ID As Integer) As Model.Investigation Implements Model.IVendorDataService.GetInvestigation
            Return Service.GetInvestigation(ID)
        End Function

        Public Function GetVendorViolationsByInvestigation(InvestigationID As Integer) As List(Of Model.VendorViolation) Implements Model.IVendorDataService.GetVendorViolationsByInvestigation
            Return Service.GetVendorViolationsByInvestigation(InvestigationID)
        End Function

        Public Function GetAllFormulaSuppliers() As List(Of Model.FormulaSupplier) Implements Model.IVendorDataService.GetAllFormulaSuppliers
            Return Service.GetAllFormulaSuppliers()
        End Function

        Public Function GetAllGrocerySuppliers() As List(Of Model.GrocerySupplier) Implements Model.IVendorDataService.GetAllGrocerySuppliers
            Return Service.GetAllGrocerySuppliers()
        End Function

        Public Function GetAllGeographicArea() As List(Of Model.GeographicArea) Implements Model.IVendorDataService.GetAllGeographicArea
            Return Service.GetAllGeographicArea()
        End Function

        Public Function GetVendorWicIdHistory(VendorID As Integer, FromDate As Date?, ToDate As Date?) As List(Of Model.VendorWICIdHistory) Implements Model.IVendorDataService.GetVendorWicIdHistory
            Return Service.GetVendorWicIdHistory(VendorID, FromDate, ToDate)
        End Function

        Public Function GetVendorWicIdHistoryByWicID(WicID As String) As Model.VendorWICIdHistory Implements Model.IVendorDataService.GetVendorWicIdHistoryByWicID
            Return Service.GetVendorWicIdHistoryByWicID(WicID)
        End Function

        Public Function SearchVendorTrainingHistory(Criteria As Model.VendorTrainingHistorySearchCriteria) As List(Of Model.VendorTrainingHistorySearchResult) Implements Model.IVendorDataService.SearchVendorTrainingHistory
            Return Service.SearchVendorTrainingHistory(Criteria)
        End Function

        ' b4: formula and grocery suppliers

        Public Function GetFormulaSupplierByID(ID As Integer) As Model.FormulaSupplier Implements Model.IVendorDataService.GetFormulaSupplierByID
            Return Service.GetFormulaSupplierByID(ID)
        End Function

        Public Function InsertOrUpdateFormulaSupplier(Supplier As Model.FormulaSupplier) As Model.FormulaSupplier Implements Model.IVendorDataService.InsertOrUpdateFormulaSupplier
            Return Service.InsertOrUpdateFormulaSupplier(Supplier)
        End Function

        Public Function GetGrocerySupplierByID(ID As Integer) As Model.GrocerySupplier Implements Model.IVendorDataService.GetGrocerySupplierByID
            Return Service.GetGrocerySupplierByID(ID)
        End Function

        Public Function InsertOrUpdateGrocerySupplier(Supplier As Model.GrocerySupplier) As Model.GrocerySupplier Implements Model.IVendorDataService.InsertOrUpdateGrocerySupplier
            Return Service.InsertOrUpdateGrocerySupplier(Supplier)
        End Function

        ' b4: geographic areas
        Public Function GetNumberOfVendorsInGeographicArea(GeographicAreaID As Integer) As Integer Implements Model.IVendorDataService.GetNumberOfVendorsInGeographicArea
            Return Service.GetNumberOfVendorsInGeographicArea(GeographicAreaID)
        End Function

        Public Function SaveGeographicArea(Area As Model.GeographicArea) As Model.GeographicArea Implements Model.IVendorDataService.SaveGeographicArea
            Return Service.SaveGeographicArea(Area)
        End Function

    End Class

End Namespace
