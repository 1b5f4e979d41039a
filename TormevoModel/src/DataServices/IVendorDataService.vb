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


        ' Case files
        ''' <summary>Saves the case file, numbering a new one after the highest number; returns it as saved.</summary>
        <OperationContract()>
        Function SaveCaseFile(CaseFile As CaseFile) As CaseFile

        ''' <summary>The case file with its investigations and sanctions; Nothing when none.</summary>
        <OperationContract()>
        Function GetCaseFile(ID As Integer) As CaseFile

        ''' <summary>The case files matching every filter given (Nothing filters nothing).</summary>
        <OperationContract()>
        Function GetCaseFiles(CaseFileNumber As Integer?, OpenedOn As Date?, IsClosed As Boolean?, WICID As Integer?, AppUserID As Integer?) As List(Of CaseFile)

        <OperationContract()>
        Function SaveCaseInvestigation(CaseInvestigation As CaseInvestigation) As Integer

        <OperationContract()>
        Function SaveCaseSanction(CaseSanction As CaseSanction) As Integer

        <OperationContract()>
        Function SaveCaseFairHearing(CaseFairHearing As CaseFairHearing) As Integer

        <OperationContract()>
        Function GetCaseInvestigators(CaseInvestigationID As Integer) As List(Of CaseInvestigator)

        <OperationContract()>
        Sub DeleteCorporateBankInfo(ID As Integer)

        <OperationContract()>
        Function SaveCaseInvestigator(CaseInvestigator As CaseInvestigator) As Integer

        ''' <summary>Removes every investigator of the investigation.</summary>
        <OperationContract()>
        Sub DeleteCaseInvestigators(CaseInvestigationID As Integer)

        <OperationContract()>
        Function GetVendorBySNAPID(SNAPID As String) As Vendor

        <OperationContract()>
        Function GetVendorLocalAgencies() As List(Of LocalAgency)

        <OperationContract()>
        Function SearchVendors(Filter As VendorSearchFilter) As List(Of VendorSearchResult)

        <OperationContract()>
        Function GetSearchVendorCount(Filter As VendorSearchFilter) As Integer

        <OperationContract()>
        Sub UpdateVendorCommentThreadID(VendorID As Integer, CommentThreadID As Integer?)

        <OperationContract()>
        Function FindDuplicateVendors(PhysicalAddress As Address, VendorID As Integer) As List(Of Vendor)

        <OperationContract()>
        Function GetHoursOfOperation(VendorOperationID As Integer) As List(Of HoursOfOperation)

        <OperationContract()>
        Sub SetVendorHighRisk(VendorID As Integer, IsHighRisk As Boolean)

        ''' <summary>
        ''' Saves the vendor with its operation (whose hours become HoursOfOperations), owners and their links,
        ''' operation states and current authorization with its assessment answers; returns the vendor as saved,
        ''' every part with its ID.
        ''' </summary>
        <OperationContract()>
        Function SaveVendor(Vendor As Vendor, HoursOfOperations As List(Of HoursOfOperation)) As Vendor

        <OperationContract()>
        Function SaveVendorRiskAnalysisSetting(Setting As VendorRiskAnalysisSetting) As Integer

        <OperationContract()>
        Function GetVendorRiskAnalysisSetting(ID As Integer?) As VendorRiskAnalysisSetting

        <OperationContract()>
        Function GetVendorRiskAnalysis(ID As Integer) As VendorRiskAnalysis

        <OperationContract()>
        Function GetVendorToVendorRiskAnalysis(VendorRiskAnalysisID As Integer, VendorID As Integer) As VendorToVendorRiskAnalysis

        <OperationContract()>
        Function SaveVendorOperation(Operation As VendorOperation) As Integer

        <OperationContract()>
        Function GetVendorEvents(VendorID As Integer, EventType As VendorEventType?, StartDate As Date?, EndDate As Date?) As List(Of VendorEvent)

        <OperationContract()>
        Function GetVendorParent(ID As Integer) As VendorParent

        <OperationContract()>
        Sub DeleteUnapprovedAndUnassociatedVendorParents()

        <OperationContract()>
        Function SaveVendorParent(Parent As VendorParent) As VendorParent

        <OperationContract()>
        Sub DeleteVendorContactPerson(ID As Integer)

        <OperationContract()>
        Sub DeleteVendorParentOwner(ID As Integer)

        <OperationContract()>
        Function SaveVendorParentOwner(Owner As VendorParentOwner) As Integer

        <OperationContract()>
        Function GetVendorAuthorization(ID As Integer) As VendorAuthorization

        <OperationContract()>
        Sub SaveVendorAuthorization(Authorization As VendorAuthorization)

        <OperationContract()>
        Function GetVendorAuthorizationStep(VendorAuthorizationStepID As Integer) As VendorAuthorizationStep

        <OperationContract()>
        Function GetVendorAssessmentQuestions() As List(Of AssessmentQuestion)

        <OperationContract()>
        Function FinishSystemVendorAuthorizationStep(VendorAuthorizationID As Integer, SystemStep As VendorAuthorization.SystemVendorAuthorizationSteps, Comment As String) As VendorAuthorizationStep
        ' Food-benefit and M-O operations
        <OperationContract()>
        Function GetComments(CommentThreadID As Integer) As List(Of Comment)

        <OperationContract()>
        Function GetAssessedVendorViolations(InvestigationActionID As Integer) As List(Of VendorViolation)

        <OperationContract()>
        Function GetMonitoringVisitByID(ID As Integer) As MonitoringVisit

        <OperationContract()>
        Function GetObligationRedemptionPercentageCalCulationDates() As List(Of Date)

        <OperationContract()>
        Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As List(Of ObligationRedemptionPercentage)

        <OperationContract()>
        Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, Arg2 As Boolean) As Decimal

        <OperationContract()>
        Function GetAllManufacturers() As List(Of Manufacturer)

        <OperationContract()>
        Function AddOrUpdateNteRule(NTERule As NTERule) As Integer

        <OperationContract()>
        Function CheckNTERuleName(RuleName As String) As Boolean

        <OperationContract()>
        Function GetNteRule(NTERuleSetID As Integer) As NTERule

        <OperationContract()>
        Function GetMockParticipantsActiveCardDetails(IsEducationalBuy As Boolean) As List(Of Tuple(Of Integer, Integer, String, Date))

        <OperationContract()>
        Function GetEducationalBuyParticipants() As List(Of MockParticipant)

        <OperationContract()>
        Function GetComplianceBuyParticipants() As List(Of MockParticipant)

        ''' <summary>Adds the fictional participant, or updates the one of its ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveMockParticipant(Participant As MockParticipant) As Integer

        ' Appointments, clinic hours and calendar operations
        ''' <summary>The vendor peer groups, the inactive ones too when asked.</summary>
        <OperationContract()>
        Function GetPeerGroups(IncludeInactive As Boolean) As List(Of PeerGroup)

        <OperationContract()>
        Function GetPeerGroup(ID As Integer) As PeerGroup

        ''' <summary>False when there is no such peer group.</summary>
        <OperationContract()>
        Function DeletePeerGroup(ID As Integer) As Boolean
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

        ' Formula and grocery suppliers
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

        ' Geographic areas
        ''' <summary>How many vendors are located in the area (by the zip code of their current physical address).</summary>
        <OperationContract()>
        Function GetNumberOfVendorsInGeographicArea(GeographicAreaID As Integer) As Integer

        ''' <summary>Saves the area with its definitions and returns it as saved.</summary>
        <OperationContract()>
        Function SaveGeographicArea(Area As GeographicArea) As GeographicArea

        ''' <summary>The violation definition; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetViolation(ID As Integer) As Violation

        ''' <summary>Every violation definition, inactive ones too.</summary>
        <OperationContract()>
        Function GetAllViolations() As List(Of Violation)

        ''' <summary>Whether any vendor violation names the definition.</summary>
        <OperationContract()>
        Function GetIsViolationUsed(ViolationID As Integer) As Boolean

        ''' <summary>Adds the violation definition, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveViolation(Violation As Violation) As Integer

        ''' <summary>The vendor's investigation cases.</summary>
        <OperationContract()>
        Function GetInvestigationsByVendorID(VendorID As Integer) As List(Of Investigation)

        ''' <summary>Stores the investigation case; returns its ID.</summary>
        <OperationContract()>
        Function SaveInvestigation(Investigation As Investigation) As Integer

        ''' <summary>Saves the educational buy with its details (a new one when ID is 0) and returns it as saved.</summary>
        <OperationContract()>
        Function InsertOrUpdateEducationalBuy(ServerID As Integer, Buy As EducationalBuy) As EducationalBuy


        ''' <summary>Numbers the compliance buy's food instruments after the highest serial number in use, saves them and returns "first-last".</summary>
        <OperationContract()>
        Function GenerateFoodInstrumentForComplianceBuy(ServerID As Integer, FoodInstruments As List(Of FoodInstrument), IsEBTEnabled As Boolean) As String

        ''' <summary>The price survey of that ID with its UPCs; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetPriceSurvey(ID As Integer) As PriceSurvey

        ''' <summary>The vendor's price surveys, soft-deleted ones included.</summary>
        <OperationContract()>
        Function GetPriceSurveysByVendor(VendorID As Integer) As List(Of PriceSurvey)

        ''' <summary>Stores the price survey (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SavePriceSurvey(Survey As PriceSurvey) As Integer

        ''' <summary>Removes the price survey for good.</summary>
        <OperationContract()>
        Sub DeletePriceSurvey(ID As Integer)

        ''' <summary>Stores the food basket with its details (replacing the ones kept before); returns it as saved.</summary>
        <OperationContract()>
        Function SaveFoodBasket(Basket As FoodBasket) As FoodBasket

        ''' <summary>Removes the food basket and its details.</summary>
        <OperationContract()>
        Sub DeleteFoodBasket(FoodBasketID As Integer)

        ''' <summary>Whether a record elsewhere refers to the food basket (then it may not be deleted).</summary>
        <OperationContract()>
        Function GetIsFoodBasketUsed(FoodBasketID As Integer) As Boolean

        ''' <summary>The criteria of every peer group.</summary>
        <OperationContract()>
        Function GetPeerGroupCriteria() As List(Of PeerGroupCriteria)

        ''' <summary>The criteria settings in force on that day (the latest effective by then); Nothing when there are none.</summary>
        <OperationContract()>
        Function GetActivePeerGroupCriteriaSetting(AsOf As Date) As PeerGroupCriteriaSetting

        ''' <summary>Stores the criteria settings (new when ID is 0); returns their ID.</summary>
        <OperationContract()>
        Function SavePeerGroupCriteriaSetting(Setting As PeerGroupCriteriaSetting) As Integer

        <OperationContract()>
        Function GetVendorCommunicationTemplates() As List(Of VendorCommunicationTemplate)

        ''' <summary>Stores the high risk record (new when its ID is 0) and returns it as stored.</summary>
        <OperationContract()>
        Function SaveVendorHighRisk(HighRisk As VendorHighRisk) As VendorHighRisk

        ''' <summary>All high risk records of the vendor, ended ones included.</summary>
        <OperationContract()>
        Function GetVendorHighRisksByVendor(VendorID As Integer) As List(Of VendorHighRisk)

        ''' <summary>Makes these the reasons of their high risk records (earlier reasons of those records are dropped) and returns them as stored.</summary>
        <OperationContract()>
        Function SaveVendorHighRiskReasons(Reasons As List(Of VendorHighRiskReason)) As List(Of VendorHighRiskReason)

        <OperationContract()>
        Function GetVendorHighRiskReasonsByHighRisk(VendorHighRiskID As Integer) As List(Of VendorHighRiskReason)

        ''' <summary>The portal users of that vendor and/or that parent (a Nothing argument doesn't filter).</summary>
        <OperationContract()>
        Function GetVendorPortalAppUsers(VendorID As Integer?, VendorParentID As Integer?) As List(Of VendorPortalAppUser)

        ''' <summary>Sets IsActive of the user's account.</summary>
        <OperationContract()>
        Sub SetVendorPortalUserActiveFlag(IsActive As Boolean, AppUserID As Integer)

        ''' <summary>Sets IsArchived of the user's account.</summary>
        <OperationContract()>
        Sub SetVendorPortalUserArchiveFlag(IsArchived As Boolean, AppUserID As Integer)

        ''' <summary>The vendor's bank record; Nothing when it has none.</summary>
        <OperationContract()>
        Function GetVendorBankInfo(VendorID As Integer) As VendorBankInfo

        <OperationContract()>
        Function SaveVendorBankInfo(Info As VendorBankInfo) As Integer

        <OperationContract()>
        Function GetVendorTermination(ID As Integer) As VendorTermination

        <OperationContract()>
        Function SaveVendorTermination(Termination As VendorTermination) As Integer

        ''' <summary>The minimum inventory (with its details) of that peer group; Nothing when it has none.</summary>
        <OperationContract()>
        Function GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID As Integer) As VendorMinimumInventory

        ''' <summary>Saves the minimum inventory with its details (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorMinimumInventory(Inventory As VendorMinimumInventory) As Integer

        ''' <summary>How many peer groups' minimum inventory or price survey holds that food subcategory.</summary>
        <OperationContract()>
        Function SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID As Integer) As Integer

        ''' <summary>The vendors registered for the training event with violations whose mandatory training no event has completed.</summary>
        <OperationContract()>
        Function GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID As Integer) As List(Of MandatoryTrainingVendor)

        ''' <summary>The vendor violation of that ID.</summary>
        <OperationContract()>
        Function GetVendorViolation(ID As Integer) As VendorViolation

        ''' <summary>Saves the vendor violation; returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorViolation(VendorViolation As VendorViolation) As Integer

        ''' <summary>Every vendor's (or the local agencies' vendors') training compliance.</summary>
        <OperationContract()>
        Function VendorTrainingComplianceSearch(LocalAgencyIDs As List(Of Integer)) As List(Of VendorTrainingComplianceSearchResult)

        ''' <summary>Every NTE data input.</summary>
        <OperationContract()>
        Function GetAllNTEDataInputs() As List(Of NTEDataInput)

        ''' <summary>Saves a vendor communication template and returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateVendorCommunicationTemplate(Template As VendorCommunicationTemplate) As Integer

        ''' <summary>Stores the redemption percentage (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveObligationRedemptionPercentage(Percentage As ObligationRedemptionPercentage) As Integer

        ''' <summary>Gives the vendor the WIC ID: stores it on the vendor and adds it to the vendor's WIC ID history, which it returns.</summary>
        <OperationContract()>
        Function AddVendorWicId(VendorID As Integer, WicId As String) As VendorWICIdHistory

        ''' <summary>True while one of the vendor's investigations has a compliance buy not completed yet.</summary>
        <OperationContract()>
        Function HasOpenComplianceBuy(VendorID As Integer) As Boolean

        ''' <summary>True while one of the vendor's investigations has an inventory audit not completed yet.</summary>
        <OperationContract()>
        Function HasOpenInventoryAudit(VendorID As Integer) As Boolean

        ''' <summary>The vendor's food basket analyses.</summary>
        <OperationContract()>
        Function GetFoodBasketAnalysesByVendorID(VendorID As Integer) As List(Of FoodBasketAnalyses)

        ''' <summary>The food basket analysis of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFoodBasketAnalysis(ID As Integer) As FoodBasketAnalyses

        ''' <summary>The vendor's peer group assignments.</summary>
        <OperationContract()>
        Function GetPeerGroupAssignments(VendorID As Integer) As List(Of PeerGroupAssignment)

        ''' <summary>Saves the vendor's peer group assignment (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SavePeerGroupAssignment(Assignment As PeerGroupAssignment) As Integer

        ''' <summary>The stored owners of that first and last name (any case), each with the vendor that lists it.</summary>
        <OperationContract()>
        Function FindDuplicateOwners(FirstName As String, LastName As String) As List(Of DuplicateOwner)

        <OperationContract()>
        Function GetVendorOwner(ID As Integer) As VendorOwner

        ''' <summary>Saves the appeal hearing (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorAppealHearing(Hearing As VendorAppealHearing) As Integer

        ''' <summary>Saves the vendor representative (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorRepresentative(Representative As VendorRepresentative) As Integer

        ''' <summary>Stores the step in its authorization's checklist in place of the step of the same VendorAuthorizationStepID.</summary>
        <OperationContract()>
        Sub SaveVendorAuthorizationStep([Step] As VendorAuthorizationStep)

        ''' <summary>Whether any peer group's minimum inventory lists this UPC.</summary>
        <OperationContract()>
        Function UPCExistsInMinimumInventoryDefinition(UPCID As Integer) As Boolean

        ''' <summary>A page (StartRecord counts from 0) of the sanctions the filter finds, ordered by the sort fields.</summary>
        <OperationContract()>
        Function GetSanctionPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As SanctionFilter) As List(Of Sanction)

        <OperationContract()>
        Function GetSanctionCount(Filter As SanctionFilter) As Integer

        ''' <summary>A page (StartRecord counts from 0) of the sanction payments the filter finds, ordered by the sort fields.</summary>
        <OperationContract()>
        Function GetSanctionTransactionPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As SanctionTransactionFilter) As List(Of SanctionTransaction)

        <OperationContract()>
        Function GetSanctionTransactionCount(Filter As SanctionTransactionFilter) As Integer

        ''' <summary>Applies the payment to the sanction of that state accounting pre-transaction: lowers its balance and records it in its history.</summary>
        <OperationContract()>
        Sub LinkSanctionPayment(StateAccountingPreTransactionID As Integer, PaymentID As Integer)

        ''' <summary>Takes the payment off the sanction it was applied to, restoring the balance.</summary>
        <OperationContract()>
        Sub UnlinkSanctionPayment(PaymentID As Integer)

        ''' <summary>Stores an adjustment of a sanction (the amount is signed and added to its balance); returns its ID.</summary>
        <OperationContract()>
        Function SaveSanctionTransaction(Transaction As SanctionToPayment) As Integer

        ''' <summary>Marks the adjustment deleted and takes its amount off the sanction's balance.</summary>
        <OperationContract()>
        Sub DeleteSanctionTransaction(TransactionID As Integer)

        ''' <summary>Stores the sanctions' scanned documents; each sanction then has scanned documents.</summary>
        <OperationContract()>
        Sub SaveSanctionScannedDocuments(Documents As List(Of SanctionScannedDocument))

        <OperationContract()>
        Sub SaveSanctionCommentThread(SanctionID As Integer, CommentThreadID As Integer)

        ''' <summary>The vendor communication of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetVendorCommunication(ID As Integer) As VendorCommunication

        ''' <summary>Stores a vendor communication sent (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorCommunication(Communication As VendorCommunication) As Integer

        ''' <summary>Stores the status of the vendor communication of that ID.</summary>
        <OperationContract()>
        Sub UpdateVendorCommunicationStatus(ID As Integer, Status As String)

        ''' <summary>The appeal hearings of that vendor.</summary>
        <OperationContract()>
        Function GetVendorAppealHearings(VendorID As Integer) As List(Of VendorAppealHearing)

        ''' <summary>Stores the peer group (a new one when ID is 0) with its criteria, which replace those of the group (none when Nothing); returns the group's ID.</summary>
        <OperationContract()>
        Function SavePeerGroup(Group As PeerGroup, Criteria As PeerGroupCriteria) As Integer

        ''' <summary>Stores the monitoring visit (a new one when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveMonitoringVisit(Visit As MonitoringVisit) As Integer

        ''' <summary>The compliance buy of that ID with its details; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetComplianceBuy(ID As Integer) As ComplianceBuy

        ''' <summary>Stores the compliance buy (a new one when ID is 0) with its details, in its investigation when it has one; returns its ID.</summary>
        <OperationContract()>
        Function SaveComplianceBuy(Buy As ComplianceBuy) As Integer

        <OperationContract()>
        Function GetVendorDisqualification(ID As Integer) As VendorDisqualification

        ''' <summary>The disqualifications of that vendor.</summary>
        <OperationContract()>
        Function GetVendorDisqualifications(VendorID As Integer) As List(Of VendorDisqualification)

        ''' <summary>Stores the disqualification (a new one when ID is 0) and disqualifies the vendor's current authorization until its end date (for good when permanent); returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorDisqualification(Disqualification As VendorDisqualification) As Integer

        ''' <summary>Starts the vendor's reauthorization: stores a new authorization in approval as its reauthorization authorization, marks the vendor reauthorizing and returns the authorization.</summary>
        <OperationContract()>
        Function BeginVendorReauthorization(VendorID As Integer) As VendorAuthorization

        ''' <summary>How many of the vendor's monitoring visits are open (never closed, or reopened since they were closed).</summary>
        <OperationContract()>
        Function GetOpenMonitoringVisitCount(VendorID As Integer) As Integer

        ''' <summary>How many families redeemed food instruments at that vendor.</summary>
        <OperationContract()>
        Function GetUniqueParticipantsServed(VendorID As Integer) As Integer

        ''' <summary>The vendor's current peer group assignment (the one without an end date); Nothing when it has none.</summary>
        <OperationContract()>
        Function GetCurrentPeerGroupAssignment(VendorID As Integer) As VendorPeerGroupAssignment

        ''' <summary>How many vendors of the state agency's local agencies are authorized (their current authorization's status is Authorized).</summary>
        <OperationContract()>
        Function GetCountOfAllAuthorizedVendors(StateAgencyID As Integer) As Integer

        ''' <summary>Stores the new peer group assignments; each ends the vendor's current assignment the day before it takes effect.</summary>
        <OperationContract()>
        Sub SaveVendorPeerGroupAssignments(Assignments As List(Of VendorPeerGroupAssignment))

        ''' <summary>How many vendors are currently assigned to that peer group.</summary>
        <OperationContract()>
        Function GetVendorCountByPeerGroup(PeerGroupID As Integer) As Integer

        ''' <summary>The assessed vendor violations that monitoring visit found.</summary>
        <OperationContract()>
        Function GetAssessedVendorViolationsForMonitorVisit(MonitoringVisitID As Integer) As List(Of VendorViolation)

        ''' <summary>Deletes the vendor violation of that ID when that monitoring visit found it.</summary>
        <OperationContract()>
        Sub DeleteVendorViolationForMonitorVisit(MonitoringVisitID As Integer, VendorViolationID As Integer)

        ''' <summary>The vendor's current sanction points: for each assessed violation still within its violation's review period (months), the sanction points of the penalty for that occurrence of the violation (the last penalty once the occurrences run out).</summary>
        <OperationContract()>
        Function GetTotalCurrentSanctionPoints(VendorID As Integer) As Integer

        ''' <summary>The price surveys (not deleted) the search finds, each with its vendor and its standing (PriceSurvey.PriceSurveyStatusesDisplay): Denied when its status is a denied one, Not Submitted before it is submitted, Pending before it takes effect, Active for the vendor's latest survey in effect, Inactive otherwise.</summary>
        <OperationContract()>
        Function SearchPriceSurveys(Search As PriceSurveySearch) As List(Of PriceSurveySearchResult)

        ''' <summary>Stores the risk analysis food-instrument setting (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorRiskAnalysisFISetting(Setting As VendorRiskAnalysisFISetting) As Integer

        ''' <summary>Every food instrument type of the risk analysis, with the food subcategories each holds.</summary>
        <OperationContract()>
        Function GetVendorRiskAnalysisFITypes() As List(Of VendorRiskAnalysisFIType)

        ''' <summary>The food-instrument setting in effect today (the latest one that took effect); Nothing when there is none.</summary>
        <OperationContract()>
        Function GetCurrentVendorRiskAnalysisFISetting() As VendorRiskAnalysisFISetting

        ''' <summary>Scores the vendors the filter selects (the state agency's vendors, of the peer groups and store types chosen, none of the excluded statuses). A vendor earns an indicator's weight when the indicator is active and its value reaches the threshold; the indicators the store can measure are VendorWithSanctions (assessed violations dated within the period) and RecordedInvestigations (investigations opened within the period). A vendor with an investigation not closed is under investigation.</summary>
        <OperationContract()>
        Function RunVendorRiskAnalysis(Filter As VendorHighRiskAnalysisFilter) As List(Of VendorToVendorRiskAnalysis)

        ''' <summary>Stores the risk analysis (new when ID is 0) with its vendor rows, each row linked to it; returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorRiskAnalysis(Analysis As VendorRiskAnalysis) As Integer

        ''' <summary>Opens an investigation of each of those vendors from the risk analysis (opened today by that user); the vendors' rows of the analysis are then under investigation.</summary>
        <OperationContract()>
        Sub CreateRiskAnalysisInvestigations(VendorRiskAnalysisID As Integer, VendorIDs As List(Of Integer), OpenedByAppUserID As Integer)

        ''' <summary>The peer group evaluation of every vendor: its current peer group, its sales and participants served, and the peer groups whose criteria it meets most (suggested) and next most (next best). A criterion counts when the active criteria setting uses it: sales volume, SNAP sales, unique participants served, store type, scanners and WIC scanners.</summary>
        <OperationContract()>
        Function GetMassPeerGroupEvalList() As List(Of MassPeerGroupEvalItem)

        ''' <summary>The food instrument of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetOverpaidFoodInstrument(FoodInstrumentID As Integer) As FoodInstrument

        ''' <summary>Stores the overpayment notices sent.</summary>
        <OperationContract()>
        Sub SaveFoodInstrumentOverpaymentComms(Notices As List(Of FoodInstrumentOverpaymentComm))

        ''' <summary>The vendors overpaid for food instruments paid within the dates (either end open when Nothing). A food instrument is overpaid by what it was paid above its price-survey value: each of its food subcategories' quantity times the highest price the vendor's price survey in effect on the paid date lists for that subcategory. Each overpaid instrument says whether a notice was printed or e-mailed for it.</summary>
        <OperationContract()>
        Function GetVendorFoodInstrumentOverpayments(StartDate As Date?, EndDate As Date?) As List(Of VendorPriceSurveyOverpayment)

        ''' <summary>The compliance buy items of mock participants: with IsEBT their EBT redemption transactions at the vendor dated within the dates (either end open when Nothing), paid ones when Redeemed and unpaid ones otherwise; without IsEBT their food instruments, when Redeemed those paid by the vendor within the dates, otherwise those not paid whose use period overlaps the dates.</summary>
        <OperationContract()>
        Function SearchComplianceBuyItems(VendorID As Integer?, StartDate As Date?, EndDate As Date?, Redeemed As Boolean, IsEBT As Boolean) As List(Of ComplianceBuySearchResult)

        ''' <summary>The (first, last) days to spend of the mock participant's food instruments not expired yet (last day today or later), each pair once, earliest first.</summary>
        <OperationContract()>
        Function GetMockParticipantDatesToSpend(MockParticipantID As Integer) As List(Of Tuple(Of Date, Date))

        ''' <summary>The mock participant household's latest card issuance that is not deactivated; Nothing when it has none.</summary>
        <OperationContract()>
        Function GetLatestMockParticipantCardIssuance(MockParticipantID As Integer) As CardIssuance

        ''' <summary>Issues the card of that number to the mock participant's household at its clinic when an active product of that product type exists (Nothing otherwise); returns the card issuance stored.</summary>
        <OperationContract()>
        Function IssueMockParticipantCard(CardNumber As String, MockParticipantID As Integer, ProductTypeID As Integer, IssuedByAppUserID As Integer) As CardIssuance

        ''' <summary>What the submitted (not deleted) price surveys say about the UPC of that ID: the surveys, those listing it and those pricing it; its average price and price per unit (price over package size); the average price per unit of the other UPCs of its subcategory and of its food category; and the wholesale price of the latest rebate contract detail of the UPC.</summary>
        <OperationContract()>
        Function GetUpcPriceSurveyStatistics(UPCID As Integer) As UpcPriceSurveyStatistics

        ''' <summary>The vendors currently assigned to that peer group other than that vendor, each eligible for the cascade unless it already has a survey (not deleted) taking effect on that date.</summary>
        <OperationContract()>
        Function GetPriceSurveyCascadeVendors(PeerGroupID As Integer, VendorID As Integer, EffectiveDate As Date?) As List(Of VendorSearchResult)

        ''' <summary>The UPCs kept under those codes.</summary>
        <OperationContract()>
        Function GetUPCsByCodes(Codes As List(Of String)) As List(Of UPC)

        ''' <summary>Disqualifies every individual named in a case sanction in force on that day (notified by then and not past its estimated term date, when it has one).</summary>
        <OperationContract()>
        Sub ApplySanctionDisqualifications(AsOf As Date)

        ''' <summary>Takes the disqualification off every disqualified individual no case sanction in force on that day names.</summary>
        <OperationContract()>
        Sub RemoveEndedSanctionDisqualifications(AsOf As Date)

    End Interface

End Namespace
