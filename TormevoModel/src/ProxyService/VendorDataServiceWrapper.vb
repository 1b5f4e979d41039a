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

        ' b6: food-benefit and M-O operations
        Public Function GetComments(CommentThreadID As Integer) As List(Of Model.Comment) Implements Model.IVendorDataService.GetComments
            Return Service.GetComments(CommentThreadID)
        End Function

        Public Function GetAssessedVendorViolations(InvestigationActionID As Integer) As List(Of Model.VendorViolation) Implements Model.IVendorDataService.GetAssessedVendorViolations
            Return Service.GetAssessedVendorViolations(InvestigationActionID)
        End Function

        Public Function GetMonitoringVisitByID(ID As Integer) As Model.MonitoringVisit Implements Model.IVendorDataService.GetMonitoringVisitByID
            Return Service.GetMonitoringVisitByID(ID)
        End Function

        Public Function GetObligationRedemptionPercentageCalCulationDates() As List(Of Model.ObligationRedemptionPercentage) Implements Model.IVendorDataService.GetObligationRedemptionPercentageCalCulationDates
            Return Service.GetObligationRedemptionPercentageCalCulationDates()
        End Function

        Public Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As Object Implements Model.IVendorDataService.GetObligationRedemptionPercentagesbyCalculationDate
            Return Service.GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate)
        End Function

        Public Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, Arg2 As Boolean) As Object Implements Model.IVendorDataService.CalculateProbableFoodInstrumentObligation
            Return Service.CalculateProbableFoodInstrumentObligation(StateAgencyID, ID, Arg2)
        End Function

        Public Function GetAllManufacturers() As List(Of Model.Manufacturer) Implements Model.IVendorDataService.GetAllManufacturers
            Return Service.GetAllManufacturers()
        End Function

        Public Function AddOrUpdateNteRule(NTERule As Object) As Integer Implements Model.IVendorDataService.AddOrUpdateNteRule
            Return Service.AddOrUpdateNteRule(NTERule)
        End Function

        Public Function CheckNTERuleName(RuleName As Object) As Boolean Implements Model.IVendorDataService.CheckNTERuleName
            Return Service.CheckNTERuleName(RuleName)
        End Function

        Public Function GetNteRule(NTERuleSetID As Integer) As Object Implements Model.IVendorDataService.GetNteRule
            Return Service.GetNteRule(NTERuleSetID)
        End Function

        Public Function GetMockParticipantsActiveCardDetails(IsEducationalBuy As Object) As List(Of Model.MockParticipant) Implements Model.IVendorDataService.GetMockParticipantsActiveCardDetails
            Return Service.GetMockParticipantsActiveCardDetails(IsEducationalBuy)
        End Function

        Public Function GetEducationalBuyParticipants() As List(Of Model.MockParticipant) Implements Model.IVendorDataService.GetEducationalBuyParticipants
            Return Service.GetEducationalBuyParticipants()
        End Function

        Public Function GetComplianceBuyParticipants() As List(Of Model.MockParticipant) Implements Model.IVendorDataService.GetComplianceBuyParticipants
            Return Service.GetComplianceBuyParticipants()
        End Function

    End Class

End Namespace
