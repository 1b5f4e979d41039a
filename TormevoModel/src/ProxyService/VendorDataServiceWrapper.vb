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

        ' b2: case files
        Public Function SaveCaseFile(CaseFile As Model.CaseFile) As Model.CaseFile Implements Model.IVendorDataService.SaveCaseFile
            Return Service.SaveCaseFile(CaseFile)
        End Function

        Public Function GetCaseFile(ID As Integer) As Model.CaseFile Implements Model.IVendorDataService.GetCaseFile
            Return Service.GetCaseFile(ID)
        End Function

        Public Function GetCaseFiles(CaseFileNumber As Integer?, OpenedOn As Date?, IsClosed As Boolean?, WICID As Integer?, AppUserID As Integer?) As List(Of Model.CaseFile) Implements Model.IVendorDataService.GetCaseFiles
            Return Service.GetCaseFiles(CaseFileNumber, OpenedOn, IsClosed, WICID, AppUserID)
        End Function

        Public Function SaveCaseInvestigation(CaseInvestigation As Model.CaseInvestigation) As Integer Implements Model.IVendorDataService.SaveCaseInvestigation
            Return Service.SaveCaseInvestigation(CaseInvestigation)
        End Function

        Public Function SaveCaseSanction(CaseSanction As Model.CaseSanction) As Integer Implements Model.IVendorDataService.SaveCaseSanction
            Return Service.SaveCaseSanction(CaseSanction)
        End Function

        Public Function SaveCaseFairHearing(CaseFairHearing As Model.CaseFairHearing) As Integer Implements Model.IVendorDataService.SaveCaseFairHearing
            Return Service.SaveCaseFairHearing(CaseFairHearing)
        End Function

        Public Function GetCaseInvestigators(CaseInvestigationID As Integer) As List(Of Model.CaseInvestigator) Implements Model.IVendorDataService.GetCaseInvestigators
            Return Service.GetCaseInvestigators(CaseInvestigationID)
        End Function

        Public Sub DeleteCorporateBankInfo(ID As Integer) Implements Model.IVendorDataService.DeleteCorporateBankInfo
            Service.DeleteCorporateBankInfo(ID)
        End Sub

        Public Function SaveCaseInvestigator(CaseInvestigator As Model.CaseInvestigator) As Integer Implements Model.IVendorDataService.SaveCaseInvestigator
            Return Service.SaveCaseInvestigator(CaseInvestigator)
        End Function

        Public Sub DeleteCaseInvestigators(CaseInvestigationID As Integer) Implements Model.IVendorDataService.DeleteCaseInvestigators
            Service.DeleteCaseInvestigators(CaseInvestigationID)
        End Sub

    End Class

End Namespace
