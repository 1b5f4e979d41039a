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

        ' b1
        ''' <summary>Every alert of the vendor.</summary>
        <OperationContract()>
        Function GetAlertsForVendor(VendorID As Integer) As List(Of AlertVendor)

        ''' <summary>Stores the vendor alert; returns its ID.</summary>
        <OperationContract()>
        Function SaveAlertVendor(Alert As AlertVendor) As Integer

        ''' <summary>The product's not-to-exceed statistics in the peer group in force at AsOf; Nothing when none are.</summary>
        <OperationContract()>
        Function GetNteStats(UPCID As Integer, PeerGroupID As Integer, AsOf As Date) As NTEStats

        ''' <summary>The mock participant's EBT transactions at the vendor, between the dates when given, not yet in a compliance buy.</summary>
        <OperationContract()>
        Function GetAvailableComplianceBuyEBTTransactions(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuyEBTRedemptionTransaction)

        ''' <summary>The mock participant's food instruments used at the vendor, between the dates when given, not yet in a compliance buy.</summary>
        <OperationContract()>
        Function GetAvailableComplianceBuyFoodInstruments(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuyDetail)

        ''' <summary>The mock participants with food instruments or EBT transactions (as asked) at the vendor not yet in a compliance buy.</summary>
        <OperationContract()>
        Function GetAvailableMockParticipants(VendorID As Integer, WithFoodInstruments As Boolean, WithEBTTransactions As Boolean, StartDate As Date?, EndDate As Date?) As List(Of MockParticipant)

        ''' <summary>The redemption discrepancies matching the filter (family WIC ID, mock participant, description), with their transactions.</summary>
        <OperationContract()>
        Function GetEBTRedemptionDiscrepancies(IncludeDismissed As Boolean, Filter As EBTRedemptionDiscrepancySearchObject) As List(Of EBTRedemptionDiscrepancySearchObject)

        ''' <summary>Marks the redemption discrepancies dismissed.</summary>
        <OperationContract()>
        Function DismissEBTRedemptionDiscrepancies(IDs As List(Of Integer)) As Boolean

    End Interface

End Namespace
