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

        ' b6: food-benefit and M-O operations
        <OperationContract()>
        Function GetComments(CommentThreadID As Integer) As List(Of Comment)

        <OperationContract()>
        Function GetAssessedVendorViolations(InvestigationActionID As Integer) As List(Of VendorViolation)

        <OperationContract()>
        Function GetMonitoringVisitByID(ID As Integer) As MonitoringVisit

        <OperationContract()>
        Function GetObligationRedemptionPercentageCalCulationDates() As List(Of ObligationRedemptionPercentage)

        <OperationContract()>
        Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As Object

        <OperationContract()>
        Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, Arg2 As Boolean) As Object

        <OperationContract()>
        Function GetAllManufacturers() As List(Of Manufacturer)

        <OperationContract()>
        Function AddOrUpdateNteRule(NTERule As Object) As Integer

        <OperationContract()>
        Function CheckNTERuleName(RuleName As Object) As Boolean

        <OperationContract()>
        Function GetNteRule(NTERuleSetID As Integer) As Object

        <OperationContract()>
        Function GetMockParticipantsActiveCardDetails(IsEducationalBuy As Object) As List(Of MockParticipant)

        <OperationContract()>
        Function GetEducationalBuyParticipants() As List(Of MockParticipant)

        <OperationContract()>
        Function GetComplianceBuyParticipants() As List(Of MockParticipant)

    End Interface

End Namespace
