Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the vendor data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class VendorDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IVendorDataService)
        Implements Model.IVendorDataService

        ''' <summary>
        ''' The base receives VendorService as the name. As with the other wrappers, relative Uri
        ''' resolution against ServicesAddress appends it after the last slash. Each public method
        ''' is tied by Implements to an IVendorDataService member of identical signature, so any
        ''' interface change needs the matching edit here.
        ''' </summary>
        Public Sub New()
            MyBase.New("VendorService")
        End Sub

        ''' <summary>
        ''' The report content comes back as one byte array in a single reply. The wrapper does not
        ''' stream it, check its length, or replace Nothing.
        ''' </summary>
        Public Function GetInventoryAuditReportContentById(ID As Integer) As Byte() Implements Model.IVendorDataService.GetInventoryAuditReportContentById
            Return Service.GetInventoryAuditReportContentById(ID)
        End Function

        ''' <summary>
        ''' The service's Vendor is returned as is. No caching takes place here, so two calls with
        ''' the same ID make two service calls.
        ''' </summary>
        Public Function GetVendor(ID As Integer) As Model.Vendor Implements Model.IVendorDataService.GetVendor
            Return Service.GetVendor(ID)
        End Function

        ''' <summary>
        ''' VendorWicId is forwarded exactly as typed, and UseLike goes through untouched. Any
        ''' partial-match behaviour belongs to the service.
        ''' </summary>
        Public Function SearchVendorByID(VendorWicId As String, UseLike As Boolean) As List(Of Model.Vendor) Implements Model.IVendorDataService.SearchVendorByID
            Return Service.SearchVendorByID(VendorWicId, UseLike)
        End Function

        Public Function GetVendorParentAll() As List(Of Model.VendorParent) Implements Model.IVendorDataService.GetVendorParentAll
            Return Service.GetVendorParentAll()
        End Function

        Public Function GetAllRepresentatives() As List(Of Model.VendorRepresentative) Implements Model.IVendorDataService.GetAllRepresentatives
            Return Service.GetAllRepresentatives()
        End Function

        ''' <summary>
        ''' This is a Sub, so the request produces no reply through this wrapper. A failure shows up
        ''' only as an exception from Service.
        ''' </summary>
        Public Sub CreateOrUpdateVendorInEBT(Request As Model.EBTUpdateVendorRequest) Implements Model.IVendorDataService.CreateOrUpdateVendorInEBT
            Service.CreateOrUpdateVendorInEBT(Request)
        End Sub

        Public Function GetAllFoodBaskets() As List(Of Model.FoodBasket) Implements Model.IVendorDataService.GetAllFoodBaskets
            Return Service.GetAllFoodBaskets()
        End Function

        ''' <summary>
        ''' Keyed by FoodBasketID. GetAllFoodBaskets above lists the baskets themselves.
        ''' </summary>
        Public Function GetAllFoodBasketDetailsByFoodBasket(FoodBasketID As Integer) As List(Of Model.FoodBasketDetail) Implements Model.IVendorDataService.GetAllFoodBasketDetailsByFoodBasket
            Return Service.GetAllFoodBasketDetailsByFoodBasket(FoodBasketID)
        End Function

        Public Function GetInvestigation(ID As Integer) As Model.Investigation Implements Model.IVendorDataService.GetInvestigation
            Return Service.GetInvestigation(ID)
        End Function

        ''' <summary>
        ''' Returns the violations for one investigation ID. GetAssessedVendorViolations further
        ''' down is keyed by an investigation action ID instead.
        ''' </summary>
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

        ''' <summary>
        ''' FromDate and ToDate are nullable. Either one may be Nothing and is forwarded that way,
        ''' with no default bound chosen here.
        ''' </summary>
        Public Function GetVendorWicIdHistory(VendorID As Integer, FromDate As Date?, ToDate As Date?) As List(Of Model.VendorWICIdHistory) Implements Model.IVendorDataService.GetVendorWicIdHistory
            Return Service.GetVendorWicIdHistory(VendorID, FromDate, ToDate)
        End Function

        ''' <summary>
        ''' Looks up by the WIC ID string and returns a single history entry. The overload above
        ''' takes a VendorID and a date window and returns a list.
        ''' </summary>
        Public Function GetVendorWicIdHistoryByWicID(WicID As String) As Model.VendorWICIdHistory Implements Model.IVendorDataService.GetVendorWicIdHistoryByWicID
            Return Service.GetVendorWicIdHistoryByWicID(WicID)
        End Function

        Public Function SearchVendorTrainingHistory(Criteria As Model.VendorTrainingHistorySearchCriteria) As List(Of Model.VendorTrainingHistorySearchResult) Implements Model.IVendorDataService.SearchVendorTrainingHistory
            Return Service.SearchVendorTrainingHistory(Criteria)
        End Function

        ' Case files
        Public Function SaveCaseFile(CaseFile As Model.CaseFile) As Model.CaseFile Implements Model.IVendorDataService.SaveCaseFile
            ' Returns the service's CaseFile. The argument is not updated by the wrapper, so
            ' callers that need saved state should keep the return value.
            Return Service.SaveCaseFile(CaseFile)
        End Function

        Public Function GetCaseFile(ID As Integer) As Model.CaseFile Implements Model.IVendorDataService.GetCaseFile
            Return Service.GetCaseFile(ID)
        End Function

        ''' <summary>
        ''' All five criteria are nullable. Any left as Nothing stay Nothing on the way to the
        ''' service.
        ''' </summary>
        Public Function GetCaseFiles(CaseFileNumber As Integer?, OpenedOn As Date?, IsClosed As Boolean?, WICID As Integer?, AppUserID As Integer?) As List(Of Model.CaseFile) Implements Model.IVendorDataService.GetCaseFiles
            Return Service.GetCaseFiles(CaseFileNumber, OpenedOn, IsClosed, WICID, AppUserID)
        End Function

        ''' <summary>
        ''' This and the two Save methods that follow return the service's Integer unchanged. The
        ''' record passed in is not modified by the wrapper.
        ''' </summary>
        Public Function SaveCaseInvestigation(CaseInvestigation As Model.CaseInvestigation) As Integer Implements Model.IVendorDataService.SaveCaseInvestigation
            Return Service.SaveCaseInvestigation(CaseInvestigation)
        End Function

        Public Function SaveCaseSanction(CaseSanction As Model.CaseSanction) As Integer Implements Model.IVendorDataService.SaveCaseSanction
            Return Service.SaveCaseSanction(CaseSanction)
        End Function

        Public Function SaveCaseFairHearing(CaseFairHearing As Model.CaseFairHearing) As Integer Implements Model.IVendorDataService.SaveCaseFairHearing
            Return Service.SaveCaseFairHearing(CaseFairHearing)
        End Function

        ''' <summary>
        ''' Lists the investigators for one investigation ID. SaveCaseInvestigator below saves them
        ''' one at a time.
        ''' </summary>
        Public Function GetCaseInvestigators(CaseInvestigationID As Integer) As List(Of Model.CaseInvestigator) Implements Model.IVendorDataService.GetCaseInvestigators
            Return Service.GetCaseInvestigators(CaseInvestigationID)
        End Function

        ''' <summary>
        ''' Deletes by ID with no return value. Only an exception signals that the call failed.
        ''' </summary>
        Public Sub DeleteCorporateBankInfo(ID As Integer) Implements Model.IVendorDataService.DeleteCorporateBankInfo
            Service.DeleteCorporateBankInfo(ID)
        End Sub

        Public Function SaveCaseInvestigator(CaseInvestigator As Model.CaseInvestigator) As Integer Implements Model.IVendorDataService.SaveCaseInvestigator
            Return Service.SaveCaseInvestigator(CaseInvestigator)
        End Function

        ''' <summary>
        ''' Takes the CaseInvestigationID rather than an investigator's ID. This one call covers
        ''' every investigator that the service ties to that investigation.
        ''' </summary>
        Public Sub DeleteCaseInvestigators(CaseInvestigationID As Integer) Implements Model.IVendorDataService.DeleteCaseInvestigators
            Service.DeleteCaseInvestigators(CaseInvestigationID)
        End Sub

        ''' <summary>
        ''' Looks up by the SNAP ID string, which is passed through without trimming or validation.
        ''' </summary>
        Public Function GetVendorBySNAPID(SNAPID As String) As Model.Vendor Implements Model.IVendorDataService.GetVendorBySNAPID
            Return Service.GetVendorBySNAPID(SNAPID)
        End Function

        Public Function GetVendorLocalAgencies() As List(Of Model.LocalAgency) Implements Model.IVendorDataService.GetVendorLocalAgencies
            Return Service.GetVendorLocalAgencies()
        End Function

        ''' <summary>
        ''' Takes the same VendorSearchFilter type as GetSearchVendorCount below. Passing one filter
        ''' object to both keeps the result page and the total count consistent.
        ''' </summary>
        Public Function SearchVendors(Filter As Model.VendorSearchFilter) As List(Of Model.VendorSearchResult) Implements Model.IVendorDataService.SearchVendors
            Return Service.SearchVendors(Filter)
        End Function

        Public Function GetSearchVendorCount(Filter As Model.VendorSearchFilter) As Integer Implements Model.IVendorDataService.GetSearchVendorCount
            Return Service.GetSearchVendorCount(Filter)
        End Function

        ''' <summary>
        ''' CommentThreadID is nullable. Passing Nothing forwards Nothing, and the wrapper does not
        ''' substitute a value.
        ''' </summary>
        Public Sub UpdateVendorCommentThreadID(VendorID As Integer, CommentThreadID As Integer?) Implements Model.IVendorDataService.UpdateVendorCommentThreadID
            Service.UpdateVendorCommentThreadID(VendorID, CommentThreadID)
        End Sub

        ''' <summary>
        ''' Sends the address together with a VendorID. How that ID affects the duplicate search is
        ''' up to the service.
        ''' </summary>
        Public Function FindDuplicateVendors(PhysicalAddress As Model.Address, VendorID As Integer) As List(Of Model.Vendor) Implements Model.IVendorDataService.FindDuplicateVendors
            Return Service.FindDuplicateVendors(PhysicalAddress, VendorID)
        End Function

        ''' <summary>
        ''' Keyed by VendorOperationID, not by VendorID.
        ''' </summary>
        Public Function GetHoursOfOperation(VendorOperationID As Integer) As List(Of Model.HoursOfOperation) Implements Model.IVendorDataService.GetHoursOfOperation
            Return Service.GetHoursOfOperation(VendorOperationID)
        End Function

        ''' <summary>
        ''' Sends only the flag. SaveVendorHighRisk further down sends a full VendorHighRisk record,
        ''' and the wrapper does not link the two calls.
        ''' </summary>
        Public Sub SetVendorHighRisk(VendorID As Integer, IsHighRisk As Boolean) Implements Model.IVendorDataService.SetVendorHighRisk
            Service.SetVendorHighRisk(VendorID, IsHighRisk)
        End Sub

        ''' <summary>
        ''' The vendor and its hours go together in one call. The Vendor returned is the service's,
        ''' and the wrapper does not write it back into the Vendor argument.
        ''' </summary>
        Public Function SaveVendor(Vendor As Model.Vendor, HoursOfOperations As List(Of Model.HoursOfOperation)) As Model.Vendor Implements Model.IVendorDataService.SaveVendor
            Return Service.SaveVendor(Vendor, HoursOfOperations)
        End Function

        Public Function SaveVendorRiskAnalysisSetting(Setting As Model.VendorRiskAnalysisSetting) As Integer Implements Model.IVendorDataService.SaveVendorRiskAnalysisSetting
            Return Service.SaveVendorRiskAnalysisSetting(Setting)
        End Function

        ''' <summary>
        ''' The ID is nullable and forwarded as Nothing when absent. Which setting the service
        ''' returns in that case is the service's choice.
        ''' </summary>
        Public Function GetVendorRiskAnalysisSetting(ID As Integer?) As Model.VendorRiskAnalysisSetting Implements Model.IVendorDataService.GetVendorRiskAnalysisSetting
            Return Service.GetVendorRiskAnalysisSetting(ID)
        End Function

        Public Function GetVendorRiskAnalysis(ID As Integer) As Model.VendorRiskAnalysis Implements Model.IVendorDataService.GetVendorRiskAnalysis
            Return Service.GetVendorRiskAnalysis(ID)
        End Function

        ''' <summary>
        ''' Both IDs are required, and the pair selects a single record.
        ''' </summary>
        Public Function GetVendorToVendorRiskAnalysis(VendorRiskAnalysisID As Integer, VendorID As Integer) As Model.VendorToVendorRiskAnalysis Implements Model.IVendorDataService.GetVendorToVendorRiskAnalysis
            Return Service.GetVendorToVendorRiskAnalysis(VendorRiskAnalysisID, VendorID)
        End Function

        Public Function SaveVendorOperation(Operation As Model.VendorOperation) As Integer Implements Model.IVendorDataService.SaveVendorOperation
            Return Service.SaveVendorOperation(Operation)
        End Function

        ''' <summary>
        ''' EventType, StartDate and EndDate are all nullable. Each is forwarded as is, so Nothing
        ''' is not replaced by any default.
        ''' </summary>
        Public Function GetVendorEvents(VendorID As Integer, EventType As Model.VendorEventType?, StartDate As Date?, EndDate As Date?) As List(Of Model.VendorEvent) Implements Model.IVendorDataService.GetVendorEvents
            Return Service.GetVendorEvents(VendorID, EventType, StartDate, EndDate)
        End Function

        Public Function GetVendorParent(ID As Integer) As Model.VendorParent Implements Model.IVendorDataService.GetVendorParent
            Return Service.GetVendorParent(ID)
        End Function

        ''' <summary>
        ''' Takes no arguments, so the selection is made entirely by the service. The caller learns
        ''' nothing about the outcome beyond an exception on failure.
        ''' </summary>
        Public Sub DeleteUnapprovedAndUnassociatedVendorParents() Implements Model.IVendorDataService.DeleteUnapprovedAndUnassociatedVendorParents
            Service.DeleteUnapprovedAndUnassociatedVendorParents()
        End Sub

        ''' <summary>
        ''' The returned VendorParent comes from the service. The Parent argument is left as the
        ''' caller passed it.
        ''' </summary>
        Public Function SaveVendorParent(Parent As Model.VendorParent) As Model.VendorParent Implements Model.IVendorDataService.SaveVendorParent
            Return Service.SaveVendorParent(Parent)
        End Function

        ''' <summary>
        ''' This and DeleteVendorParentOwner below each take one ID and return nothing.
        ''' </summary>
        Public Sub DeleteVendorContactPerson(ID As Integer) Implements Model.IVendorDataService.DeleteVendorContactPerson
            Service.DeleteVendorContactPerson(ID)
        End Sub

        Public Sub DeleteVendorParentOwner(ID As Integer) Implements Model.IVendorDataService.DeleteVendorParentOwner
            Service.DeleteVendorParentOwner(ID)
        End Sub

        Public Function SaveVendorParentOwner(Owner As Model.VendorParentOwner) As Integer Implements Model.IVendorDataService.SaveVendorParentOwner
            Return Service.SaveVendorParentOwner(Owner)
        End Function

        Public Function GetVendorAuthorization(ID As Integer) As Model.VendorAuthorization Implements Model.IVendorDataService.GetVendorAuthorization
            Return Service.GetVendorAuthorization(ID)
        End Function

        ''' <summary>
        ''' This is a Sub, so nothing the service sets on the authorization comes back.
        ''' GetVendorAuthorization reads it again.
        ''' </summary>
        Public Sub SaveVendorAuthorization(Authorization As Model.VendorAuthorization) Implements Model.IVendorDataService.SaveVendorAuthorization
            Service.SaveVendorAuthorization(Authorization)
        End Sub

        Public Function GetVendorAuthorizationStep(VendorAuthorizationStepID As Integer) As Model.VendorAuthorizationStep Implements Model.IVendorDataService.GetVendorAuthorizationStep
            Return Service.GetVendorAuthorizationStep(VendorAuthorizationStepID)
        End Function

        Public Function GetVendorAssessmentQuestions() As List(Of Model.AssessmentQuestion) Implements Model.IVendorDataService.GetVendorAssessmentQuestions
            Return Service.GetVendorAssessmentQuestions()
        End Function

        ''' <summary>
        ''' SystemStep is the nested enum VendorAuthorization.SystemVendorAuthorizationSteps.
        ''' Comment is forwarded as given, Nothing included, and the step the service returns is
        ''' passed back.
        ''' </summary>
        Public Function FinishSystemVendorAuthorizationStep(VendorAuthorizationID As Integer, SystemStep As Model.VendorAuthorization.SystemVendorAuthorizationSteps, Comment As String) As Model.VendorAuthorizationStep Implements Model.IVendorDataService.FinishSystemVendorAuthorizationStep
            Return Service.FinishSystemVendorAuthorizationStep(VendorAuthorizationID, SystemStep, Comment)
        End Function

        ' Food-benefit and M-O operations
        Public Function GetComments(CommentThreadID As Integer) As List(Of Model.Comment) Implements Model.IVendorDataService.GetComments
            Return Service.GetComments(CommentThreadID)
        End Function

        Public Function GetAssessedVendorViolations(InvestigationActionID As Integer) As List(Of Model.VendorViolation) Implements Model.IVendorDataService.GetAssessedVendorViolations
            Return Service.GetAssessedVendorViolations(InvestigationActionID)
        End Function

        Public Function GetMonitoringVisitByID(ID As Integer) As Model.MonitoringVisit Implements Model.IVendorDataService.GetMonitoringVisitByID
            Return Service.GetMonitoringVisitByID(ID)
        End Function

        ''' <summary>
        ''' Returns bare dates. One of them can be passed to
        ''' GetObligationRedemptionPercentagesbyCalculationDate.
        ''' </summary>
        Public Function GetObligationRedemptionPercentageCalCulationDates() As List(Of Date) Implements Model.IVendorDataService.GetObligationRedemptionPercentageCalCulationDates
            Return Service.GetObligationRedemptionPercentageCalCulationDates()
        End Function

        Public Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As List(Of Model.ObligationRedemptionPercentage) Implements Model.IVendorDataService.GetObligationRedemptionPercentagesbyCalculationDate
            Return Service.GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate)
        End Function

        ''' <summary>
        ''' The Decimal comes from the service. IncludePaid is forwarded untouched, and the wrapper
        ''' performs no rounding.
        ''' </summary>
        Public Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, IncludePaid As Boolean) As Decimal Implements Model.IVendorDataService.CalculateProbableFoodInstrumentObligation
            Return Service.CalculateProbableFoodInstrumentObligation(StateAgencyID, ID, IncludePaid)
        End Function

        Public Function GetAllManufacturers() As List(Of Model.Manufacturer) Implements Model.IVendorDataService.GetAllManufacturers
            Return Service.GetAllManufacturers()
        End Function

        ''' <summary>
        ''' AddOrUpdate: whether the rule is inserted or updated is decided by the service, not by
        ''' this wrapper.
        ''' </summary>
        Public Function AddOrUpdateNteRule(NTERule As Model.NTERule) As Integer Implements Model.IVendorDataService.AddOrUpdateNteRule
            Return Service.AddOrUpdateNteRule(NTERule)
        End Function

        ''' <summary>
        ''' Sends only the name, and the Boolean result is returned unchanged.
        ''' </summary>
        Public Function CheckNTERuleName(RuleName As String) As Boolean Implements Model.IVendorDataService.CheckNTERuleName
            Return Service.CheckNTERuleName(RuleName)
        End Function

        Public Function GetNteRule(NTERuleSetID As Integer) As Model.NTERule Implements Model.IVendorDataService.GetNteRule
            Return Service.GetNteRule(NTERuleSetID)
        End Function

        ''' <summary>
        ''' Results are unnamed tuples. Callers read them by position as Item1 (Integer), Item2
        ''' (Integer), Item3 (String) and Item4 (Date), so the service and its callers must agree on
        ''' that order.
        ''' </summary>
        Public Function GetMockParticipantsActiveCardDetails(IsEducationalBuy As Boolean) As List(Of Tuple(Of Integer, Integer, String, Date)) Implements Model.IVendorDataService.GetMockParticipantsActiveCardDetails
            Return Service.GetMockParticipantsActiveCardDetails(IsEducationalBuy)
        End Function

        ''' <summary>
        ''' This and GetComplianceBuyParticipants below return the same MockParticipant type. The
        ''' list differs only by which service operation is called.
        ''' </summary>
        Public Function GetEducationalBuyParticipants() As List(Of Model.MockParticipant) Implements Model.IVendorDataService.GetEducationalBuyParticipants
            Return Service.GetEducationalBuyParticipants()
        End Function

        Public Function GetComplianceBuyParticipants() As List(Of Model.MockParticipant) Implements Model.IVendorDataService.GetComplianceBuyParticipants
            Return Service.GetComplianceBuyParticipants()
        End Function

        Public Function SaveMockParticipant(Participant As Model.MockParticipant) As Integer Implements Model.IVendorDataService.SaveMockParticipant
            Return Service.SaveMockParticipant(Participant)
        End Function

        ' Appointments, clinic hours and calendar operations
        Public Function GetPeerGroups(IncludeInactive As Boolean) As List(Of Model.PeerGroup) Implements Model.IVendorDataService.GetPeerGroups
            ' IncludeInactive is forwarded untouched.
            Return Service.GetPeerGroups(IncludeInactive)
        End Function

        Public Function GetPeerGroup(ID As Integer) As Model.PeerGroup Implements Model.IVendorDataService.GetPeerGroup
            Return Service.GetPeerGroup(ID)
        End Function

        ''' <summary>
        ''' Returns the service's Boolean. A failed call surfaces as an exception rather than False.
        ''' </summary>
        Public Function DeletePeerGroup(ID As Integer) As Boolean Implements Model.IVendorDataService.DeletePeerGroup
            Return Service.DeletePeerGroup(ID)
        End Function

        ' Formula and grocery suppliers

        Public Function GetFormulaSupplierByID(ID As Integer) As Model.FormulaSupplier Implements Model.IVendorDataService.GetFormulaSupplierByID
            Return Service.GetFormulaSupplierByID(ID)
        End Function

        ''' <summary>
        ''' Returns the service's supplier. The Supplier argument is not updated here, and the same
        ''' holds for InsertOrUpdateGrocerySupplier below.
        ''' </summary>
        Public Function InsertOrUpdateFormulaSupplier(Supplier As Model.FormulaSupplier) As Model.FormulaSupplier Implements Model.IVendorDataService.InsertOrUpdateFormulaSupplier
            Return Service.InsertOrUpdateFormulaSupplier(Supplier)
        End Function

        Public Function GetGrocerySupplierByID(ID As Integer) As Model.GrocerySupplier Implements Model.IVendorDataService.GetGrocerySupplierByID
            Return Service.GetGrocerySupplierByID(ID)
        End Function

        Public Function InsertOrUpdateGrocerySupplier(Supplier As Model.GrocerySupplier) As Model.GrocerySupplier Implements Model.IVendorDataService.InsertOrUpdateGrocerySupplier
            Return Service.InsertOrUpdateGrocerySupplier(Supplier)
        End Function

        ' Geographic areas
        Public Function GetNumberOfVendorsInGeographicArea(GeographicAreaID As Integer) As Integer Implements Model.IVendorDataService.GetNumberOfVendorsInGeographicArea
            ' Returns a count for one area ID, with no caching. Each call asks the service again.
            Return Service.GetNumberOfVendorsInGeographicArea(GeographicAreaID)
        End Function

        ''' <summary>
        ''' The GeographicArea returned is the service's, and the Area argument is not touched by
        ''' the wrapper.
        ''' </summary>
        Public Function SaveGeographicArea(Area As Model.GeographicArea) As Model.GeographicArea Implements Model.IVendorDataService.SaveGeographicArea
            Return Service.SaveGeographicArea(Area)
        End Function

        Public Function GetAlertsForVendor(VendorID As Integer) As List(Of Model.AlertVendor) Implements Model.IVendorDataService.GetAlertsForVendor
            Return Service.GetAlertsForVendor(VendorID)
        End Function

        Public Function SaveAlertVendor(Alert As Model.AlertVendor) As Integer Implements Model.IVendorDataService.SaveAlertVendor
            Return Service.SaveAlertVendor(Alert)
        End Function

        ''' <summary>
        ''' All three values are required. AsOf is a non-nullable Date, so a caller cannot leave it
        ''' unset.
        ''' </summary>
        Public Function GetNteStats(UPCID As Integer, PeerGroupID As Integer, AsOf As Date) As Model.NTEStats Implements Model.IVendorDataService.GetNteStats
            Return Service.GetNteStats(UPCID, PeerGroupID, AsOf)
        End Function

        ''' <summary>
        ''' The date window is nullable at both ends. VendorID and MockParticipantID are required.
        ''' </summary>
        Public Function GetAvailableComplianceBuyEBTTransactions(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of Model.ComplianceBuyEBTRedemptionTransaction) Implements Model.IVendorDataService.GetAvailableComplianceBuyEBTTransactions
            Return Service.GetAvailableComplianceBuyEBTTransactions(VendorID, MockParticipantID, StartDate, EndDate)
        End Function

        Public Function GetAvailableComplianceBuyFoodInstruments(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of Model.ComplianceBuyDetail) Implements Model.IVendorDataService.GetAvailableComplianceBuyFoodInstruments
            Return Service.GetAvailableComplianceBuyFoodInstruments(VendorID, MockParticipantID, StartDate, EndDate)
        End Function

        ''' <summary>
        ''' The two Boolean switches and the nullable dates are all forwarded as given. The wrapper
        ''' does not check the switches against each other.
        ''' </summary>
        Public Function GetAvailableMockParticipants(VendorID As Integer, WithFoodInstruments As Boolean, WithEBTTransactions As Boolean, StartDate As Date?, EndDate As Date?) As List(Of Model.MockParticipant) Implements Model.IVendorDataService.GetAvailableMockParticipants
            Return Service.GetAvailableMockParticipants(VendorID, WithFoodInstruments, WithEBTTransactions, StartDate, EndDate)
        End Function

        ''' <summary>
        ''' The filter has the same type as the result items. IncludeDismissed travels as a separate
        ''' argument.
        ''' </summary>
        Public Function GetEBTRedemptionDiscrepancies(IncludeDismissed As Boolean, Filter As Model.EBTRedemptionDiscrepancySearchObject) As List(Of Model.EBTRedemptionDiscrepancySearchObject) Implements Model.IVendorDataService.GetEBTRedemptionDiscrepancies
            Return Service.GetEBTRedemptionDiscrepancies(IncludeDismissed, Filter)
        End Function

        ''' <summary>
        ''' The IDs go in one list, and the Boolean result is returned as is. An empty list is
        ''' forwarded unchanged.
        ''' </summary>
        Public Function DismissEBTRedemptionDiscrepancies(IDs As List(Of Integer)) As Boolean Implements Model.IVendorDataService.DismissEBTRedemptionDiscrepancies
            Return Service.DismissEBTRedemptionDiscrepancies(IDs)
        End Function

        Public Function GetViolation(ID As Integer) As Model.Violation Implements Model.IVendorDataService.GetViolation
            Return Service.GetViolation(ID)
        End Function

        Public Function GetAllViolations() As List(Of Model.Violation) Implements Model.IVendorDataService.GetAllViolations
            Return Service.GetAllViolations()
        End Function

        ''' <summary>
        ''' This check is a separate call. SaveViolation below does not consult it.
        ''' </summary>
        Public Function GetIsViolationUsed(ViolationID As Integer) As Boolean Implements Model.IVendorDataService.GetIsViolationUsed
            Return Service.GetIsViolationUsed(ViolationID)
        End Function

        Public Function SaveViolation(Violation As Model.Violation) As Integer Implements Model.IVendorDataService.SaveViolation
            Return Service.SaveViolation(Violation)
        End Function

        ''' <summary>
        ''' Keyed by VendorID, whereas GetInvestigation above is keyed by the investigation's own
        ''' ID.
        ''' </summary>
        Public Function GetInvestigationsByVendorID(VendorID As Integer) As List(Of Model.Investigation) Implements Model.IVendorDataService.GetInvestigationsByVendorID
            Return Service.GetInvestigationsByVendorID(VendorID)
        End Function

        Public Function SaveInvestigation(Investigation As Model.Investigation) As Integer Implements Model.IVendorDataService.SaveInvestigation
            Return Service.SaveInvestigation(Investigation)
        End Function

        ''' <summary>
        ''' ServerID travels alongside the buy. The EducationalBuy returned is the service's, not
        ''' the argument.
        ''' </summary>
        Public Function InsertOrUpdateEducationalBuy(ServerID As Integer, Buy As Model.EducationalBuy) As Model.EducationalBuy Implements Model.IVendorDataService.InsertOrUpdateEducationalBuy
            Return Service.InsertOrUpdateEducationalBuy(ServerID, Buy)
        End Function


        ''' <summary>
        ''' The instruments list, ServerID and IsEBTEnabled go in one call. A String comes back
        ''' unchanged.
        ''' </summary>
        Public Function GenerateFoodInstrumentForComplianceBuy(ServerID As Integer, FoodInstruments As List(Of Model.FoodInstrument), IsEBTEnabled As Boolean) As String Implements Model.IVendorDataService.GenerateFoodInstrumentForComplianceBuy
            Return Service.GenerateFoodInstrumentForComplianceBuy(ServerID, FoodInstruments, IsEBTEnabled)
        End Function

        Public Function GetPriceSurvey(ID As Integer) As Model.PriceSurvey Implements Model.IVendorDataService.GetPriceSurvey
            Return Service.GetPriceSurvey(ID)
        End Function

        Public Function GetPriceSurveysByVendor(VendorID As Integer) As List(Of Model.PriceSurvey) Implements Model.IVendorDataService.GetPriceSurveysByVendor
            Return Service.GetPriceSurveysByVendor(VendorID)
        End Function

        Public Function SavePriceSurvey(Survey As Model.PriceSurvey) As Integer Implements Model.IVendorDataService.SavePriceSurvey
            Return Service.SavePriceSurvey(Survey)
        End Function

        ''' <summary>
        ''' Deletes by ID and returns nothing.
        ''' </summary>
        Public Sub DeletePriceSurvey(ID As Integer) Implements Model.IVendorDataService.DeletePriceSurvey
            Service.DeletePriceSurvey(ID)
        End Sub

        Public Function SaveFoodBasket(Basket As Model.FoodBasket) As Model.FoodBasket Implements Model.IVendorDataService.SaveFoodBasket
            Return Service.SaveFoodBasket(Basket)
        End Function

        ''' <summary>
        ''' This call does not consult GetIsFoodBasketUsed below. Any in-use check before deleting
        ''' has to be made by the caller or by the service.
        ''' </summary>
        Public Sub DeleteFoodBasket(FoodBasketID As Integer) Implements Model.IVendorDataService.DeleteFoodBasket
            Service.DeleteFoodBasket(FoodBasketID)
        End Sub

        Public Function GetIsFoodBasketUsed(FoodBasketID As Integer) As Boolean Implements Model.IVendorDataService.GetIsFoodBasketUsed
            Return Service.GetIsFoodBasketUsed(FoodBasketID)
        End Function

        Public Function GetPeerGroupCriteria() As List(Of Model.PeerGroupCriteria) Implements Model.IVendorDataService.GetPeerGroupCriteria
            Return Service.GetPeerGroupCriteria()
        End Function

        ''' <summary>
        ''' AsOf is required. The service chooses which setting counts as active at that date.
        ''' </summary>
        Public Function GetActivePeerGroupCriteriaSetting(AsOf As Date) As Model.PeerGroupCriteriaSetting Implements Model.IVendorDataService.GetActivePeerGroupCriteriaSetting
            Return Service.GetActivePeerGroupCriteriaSetting(AsOf)
        End Function

        Public Function SavePeerGroupCriteriaSetting(Setting As Model.PeerGroupCriteriaSetting) As Integer Implements Model.IVendorDataService.SavePeerGroupCriteriaSetting
            Return Service.SavePeerGroupCriteriaSetting(Setting)
        End Function

        Public Function GetVendorCommunicationTemplates() As List(Of Model.VendorCommunicationTemplate) Implements Model.IVendorDataService.GetVendorCommunicationTemplates
            Return Service.GetVendorCommunicationTemplates()
        End Function

        Public Function SaveVendorHighRisk(HighRisk As Model.VendorHighRisk) As Model.VendorHighRisk Implements Model.IVendorDataService.SaveVendorHighRisk
            Return Service.SaveVendorHighRisk(HighRisk)
        End Function

        Public Function GetVendorHighRisksByVendor(VendorID As Integer) As List(Of Model.VendorHighRisk) Implements Model.IVendorDataService.GetVendorHighRisksByVendor
            Return Service.GetVendorHighRisksByVendor(VendorID)
        End Function

        Public Function SaveVendorHighRiskReasons(Reasons As List(Of Model.VendorHighRiskReason)) As List(Of Model.VendorHighRiskReason) Implements Model.IVendorDataService.SaveVendorHighRiskReasons
            Return Service.SaveVendorHighRiskReasons(Reasons)
        End Function

        Public Function GetVendorHighRiskReasonsByHighRisk(VendorHighRiskID As Integer) As List(Of Model.VendorHighRiskReason) Implements Model.IVendorDataService.GetVendorHighRiskReasonsByHighRisk
            Return Service.GetVendorHighRiskReasonsByHighRisk(VendorHighRiskID)
        End Function

        ''' <summary>
        ''' Both IDs are nullable and are forwarded as Nothing when unset.
        ''' </summary>
        Public Function GetVendorPortalAppUsers(VendorID As Integer?, VendorParentID As Integer?) As List(Of Model.VendorPortalAppUser) Implements Model.IVendorDataService.GetVendorPortalAppUsers
            Return Service.GetVendorPortalAppUsers(VendorID, VendorParentID)
        End Function

        ''' <summary>
        ''' The flag comes before the user ID here, as in SetVendorPortalUserArchiveFlag below.
        ''' Because the types differ, swapping the arguments will not compile.
        ''' </summary>
        Public Sub SetVendorPortalUserActiveFlag(IsActive As Boolean, AppUserID As Integer) Implements Model.IVendorDataService.SetVendorPortalUserActiveFlag
            Service.SetVendorPortalUserActiveFlag(IsActive, AppUserID)
        End Sub

        Public Sub SetVendorPortalUserArchiveFlag(IsArchived As Boolean, AppUserID As Integer) Implements Model.IVendorDataService.SetVendorPortalUserArchiveFlag
            Service.SetVendorPortalUserArchiveFlag(IsArchived, AppUserID)
        End Sub

        ''' <summary>
        ''' Keyed by VendorID. SaveVendorBankInfo below sends the whole record.
        ''' </summary>
        Public Function GetVendorBankInfo(VendorID As Integer) As Model.VendorBankInfo Implements Model.IVendorDataService.GetVendorBankInfo
            Return Service.GetVendorBankInfo(VendorID)
        End Function

        Public Function SaveVendorBankInfo(Info As Model.VendorBankInfo) As Integer Implements Model.IVendorDataService.SaveVendorBankInfo
            Return Service.SaveVendorBankInfo(Info)
        End Function

        Public Function GetVendorTermination(ID As Integer) As Model.VendorTermination Implements Model.IVendorDataService.GetVendorTermination
            Return Service.GetVendorTermination(ID)
        End Function

        Public Function SaveVendorTermination(Termination As Model.VendorTermination) As Integer Implements Model.IVendorDataService.SaveVendorTermination
            Return Service.SaveVendorTermination(Termination)
        End Function

        ''' <summary>
        ''' Keyed by PeerGroupID, and the service decides which inventory record is current.
        ''' </summary>
        Public Function GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID As Integer) As Model.VendorMinimumInventory Implements Model.IVendorDataService.GetCurrentVendorMinimumInventoryForPriceSurvey
            Return Service.GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID)
        End Function

        Public Function SaveVendorMinimumInventory(Inventory As Model.VendorMinimumInventory) As Integer Implements Model.IVendorDataService.SaveVendorMinimumInventory
            Return Service.SaveVendorMinimumInventory(Inventory)
        End Function

        ''' <summary>
        ''' The FoodSubcategoryID is forwarded, and an Integer is returned as given.
        ''' </summary>
        Public Function SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID As Integer) As Integer Implements Model.IVendorDataService.SearchVendorPriceSurveyAndMinimumInventoryDefintion
            Return Service.SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID)
        End Function

        Public Function GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID As Integer) As List(Of Model.MandatoryTrainingVendor) Implements Model.IVendorDataService.GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent
            Return Service.GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID)
        End Function

        Public Function GetVendorViolation(ID As Integer) As Model.VendorViolation Implements Model.IVendorDataService.GetVendorViolation
            Return Service.GetVendorViolation(ID)
        End Function

        Public Function SaveVendorViolation(VendorViolation As Model.VendorViolation) As Integer Implements Model.IVendorDataService.SaveVendorViolation
            Return Service.SaveVendorViolation(VendorViolation)
        End Function

        ''' <summary>
        ''' The agency IDs go as one list. An empty list is passed through without a check.
        ''' </summary>
        Public Function VendorTrainingComplianceSearch(LocalAgencyIDs As List(Of Integer)) As List(Of Model.VendorTrainingComplianceSearchResult) Implements Model.IVendorDataService.VendorTrainingComplianceSearch
            Return Service.VendorTrainingComplianceSearch(LocalAgencyIDs)
        End Function

        Public Function GetAllNTEDataInputs() As List(Of Model.NTEDataInput) Implements Model.IVendorDataService.GetAllNTEDataInputs
            Return Service.GetAllNTEDataInputs()
        End Function

        Public Function AddOrUpdateVendorCommunicationTemplate(Template As Model.VendorCommunicationTemplate) As Integer Implements Model.IVendorDataService.AddOrUpdateVendorCommunicationTemplate
            Return Service.AddOrUpdateVendorCommunicationTemplate(Template)
        End Function

        Public Function SaveObligationRedemptionPercentage(Percentage As Model.ObligationRedemptionPercentage) As Integer Implements Model.IVendorDataService.SaveObligationRedemptionPercentage
            Return Service.SaveObligationRedemptionPercentage(Percentage)
        End Function

        ''' <summary>
        ''' The WIC ID string is forwarded exactly as passed. The history entry the service creates
        ''' is returned.
        ''' </summary>
        Public Function AddVendorWicId(VendorID As Integer, WicId As String) As Model.VendorWICIdHistory Implements Model.IVendorDataService.AddVendorWicId
            Return Service.AddVendorWicId(VendorID, WicId)
        End Function

        ''' <summary>
        ''' This and HasOpenInventoryAudit below each make their own service call. Nothing is
        ''' combined or cached here.
        ''' </summary>
        Public Function HasOpenComplianceBuy(VendorID As Integer) As Boolean Implements Model.IVendorDataService.HasOpenComplianceBuy
            Return Service.HasOpenComplianceBuy(VendorID)
        End Function

        Public Function HasOpenInventoryAudit(VendorID As Integer) As Boolean Implements Model.IVendorDataService.HasOpenInventoryAudit
            Return Service.HasOpenInventoryAudit(VendorID)
        End Function

        Public Function GetFoodBasketAnalysesByVendorID(VendorID As Integer) As List(Of Model.FoodBasketAnalyses) Implements Model.IVendorDataService.GetFoodBasketAnalysesByVendorID
            Return Service.GetFoodBasketAnalysesByVendorID(VendorID)
        End Function

        Public Function GetFoodBasketAnalysis(ID As Integer) As Model.FoodBasketAnalyses Implements Model.IVendorDataService.GetFoodBasketAnalysis
            Return Service.GetFoodBasketAnalysis(ID)
        End Function

        Public Function GetPeerGroupAssignments(VendorID As Integer) As List(Of Model.PeerGroupAssignment) Implements Model.IVendorDataService.GetPeerGroupAssignments
            Return Service.GetPeerGroupAssignments(VendorID)
        End Function

        Public Function SavePeerGroupAssignment(Assignment As Model.PeerGroupAssignment) As Integer Implements Model.IVendorDataService.SavePeerGroupAssignment
            Return Service.SavePeerGroupAssignment(Assignment)
        End Function

        ''' <summary>
        ''' Matching uses only first and last name. Both strings are forwarded untouched.
        ''' </summary>
        Public Function FindDuplicateOwners(FirstName As String, LastName As String) As List(Of Model.DuplicateOwner) Implements Model.IVendorDataService.FindDuplicateOwners
            Return Service.FindDuplicateOwners(FirstName, LastName)
        End Function

        Public Function GetVendorOwner(ID As Integer) As Model.VendorOwner Implements Model.IVendorDataService.GetVendorOwner
            Return Service.GetVendorOwner(ID)
        End Function

        Public Function SaveVendorAppealHearing(Hearing As Model.VendorAppealHearing) As Integer Implements Model.IVendorDataService.SaveVendorAppealHearing
            Return Service.SaveVendorAppealHearing(Hearing)
        End Function

        Public Function SaveVendorRepresentative(Representative As Model.VendorRepresentative) As Integer Implements Model.IVendorDataService.SaveVendorRepresentative
            Return Service.SaveVendorRepresentative(Representative)
        End Function

        ''' <summary>
        ''' The brackets around Step are needed because Step is a Visual Basic keyword. The call
        ''' returns nothing.
        ''' </summary>
        Public Sub SaveVendorAuthorizationStep([Step] As Model.VendorAuthorizationStep) Implements Model.IVendorDataService.SaveVendorAuthorizationStep
            Service.SaveVendorAuthorizationStep([Step])
        End Sub

        Public Function UPCExistsInMinimumInventoryDefinition(UPCID As Integer) As Boolean Implements Model.IVendorDataService.UPCExistsInMinimumInventoryDefinition
            Return Service.UPCExistsInMinimumInventoryDefinition(UPCID)
        End Function

        ''' <summary>
        ''' StartRecord and RecordCount are passed through unchecked, so a negative or oversized
        ''' window is left to the service. Use the same SanctionFilter with GetSanctionCount below
        ''' to get the total for paging.
        ''' </summary>
        Public Function GetSanctionPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of Model.SortDescription), Filter As Model.SanctionFilter) As List(Of Model.Sanction) Implements Model.IVendorDataService.GetSanctionPage
            Return Service.GetSanctionPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Function GetSanctionCount(Filter As Model.SanctionFilter) As Integer Implements Model.IVendorDataService.GetSanctionCount
            Return Service.GetSanctionCount(Filter)
        End Function

        ''' <summary>
        ''' This works the same way as GetSanctionPage, but for transactions. It pairs with
        ''' GetSanctionTransactionCount, which takes the same filter type.
        ''' </summary>
        Public Function GetSanctionTransactionPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of Model.SortDescription), Filter As Model.SanctionTransactionFilter) As List(Of Model.SanctionTransaction) Implements Model.IVendorDataService.GetSanctionTransactionPage
            Return Service.GetSanctionTransactionPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Function GetSanctionTransactionCount(Filter As Model.SanctionTransactionFilter) As Integer Implements Model.IVendorDataService.GetSanctionTransactionCount
            Return Service.GetSanctionTransactionCount(Filter)
        End Function

        ''' <summary>
        ''' Linking needs both IDs. UnlinkSanctionPayment below needs only the PaymentID.
        ''' </summary>
        Public Sub LinkSanctionPayment(StateAccountingPreTransactionID As Integer, PaymentID As Integer) Implements Model.IVendorDataService.LinkSanctionPayment
            Service.LinkSanctionPayment(StateAccountingPreTransactionID, PaymentID)
        End Sub

        Public Sub UnlinkSanctionPayment(PaymentID As Integer) Implements Model.IVendorDataService.UnlinkSanctionPayment
            Service.UnlinkSanctionPayment(PaymentID)
        End Sub

        ''' <summary>
        ''' The parameter type is SanctionToPayment, not SanctionTransaction. The Integer result is
        ''' returned unchanged.
        ''' </summary>
        Public Function SaveSanctionTransaction(Transaction As Model.SanctionToPayment) As Integer Implements Model.IVendorDataService.SaveSanctionTransaction
            Return Service.SaveSanctionTransaction(Transaction)
        End Function

        Public Sub DeleteSanctionTransaction(TransactionID As Integer) Implements Model.IVendorDataService.DeleteSanctionTransaction
            Service.DeleteSanctionTransaction(TransactionID)
        End Sub

        ''' <summary>
        ''' All documents go in one call, and nothing is returned.
        ''' </summary>
        Public Sub SaveSanctionScannedDocuments(Documents As List(Of Model.SanctionScannedDocument)) Implements Model.IVendorDataService.SaveSanctionScannedDocuments
            Service.SaveSanctionScannedDocuments(Documents)
        End Sub

        Public Sub SaveSanctionCommentThread(SanctionID As Integer, CommentThreadID As Integer) Implements Model.IVendorDataService.SaveSanctionCommentThread
            Service.SaveSanctionCommentThread(SanctionID, CommentThreadID)
        End Sub

        Public Function GetVendorCommunication(ID As Integer) As Model.VendorCommunication Implements Model.IVendorDataService.GetVendorCommunication
            Return Service.GetVendorCommunication(ID)
        End Function

        Public Function SaveVendorCommunication(Communication As Model.VendorCommunication) As Integer Implements Model.IVendorDataService.SaveVendorCommunication
            Return Service.SaveVendorCommunication(Communication)
        End Function

        ''' <summary>
        ''' Status is a free string forwarded without validation.
        ''' </summary>
        Public Sub UpdateVendorCommunicationStatus(ID As Integer, Status As String) Implements Model.IVendorDataService.UpdateVendorCommunicationStatus
            Service.UpdateVendorCommunicationStatus(ID, Status)
        End Sub

        Public Function GetVendorAppealHearings(VendorID As Integer) As List(Of Model.VendorAppealHearing) Implements Model.IVendorDataService.GetVendorAppealHearings
            Return Service.GetVendorAppealHearings(VendorID)
        End Function

        ''' <summary>
        ''' The group and its criteria are sent together in one call.
        ''' </summary>
        Public Function SavePeerGroup(Group As Model.PeerGroup, Criteria As Model.PeerGroupCriteria) As Integer Implements Model.IVendorDataService.SavePeerGroup
            Return Service.SavePeerGroup(Group, Criteria)
        End Function

        Public Function SaveMonitoringVisit(Visit As Model.MonitoringVisit) As Integer Implements Model.IVendorDataService.SaveMonitoringVisit
            Return Service.SaveMonitoringVisit(Visit)
        End Function

        Public Function GetComplianceBuy(ID As Integer) As Model.ComplianceBuy Implements Model.IVendorDataService.GetComplianceBuy
            Return Service.GetComplianceBuy(ID)
        End Function

        Public Function SaveComplianceBuy(Buy As Model.ComplianceBuy) As Integer Implements Model.IVendorDataService.SaveComplianceBuy
            Return Service.SaveComplianceBuy(Buy)
        End Function

        Public Function GetVendorDisqualification(ID As Integer) As Model.VendorDisqualification Implements Model.IVendorDataService.GetVendorDisqualification
            Return Service.GetVendorDisqualification(ID)
        End Function

        Public Function GetVendorDisqualifications(VendorID As Integer) As List(Of Model.VendorDisqualification) Implements Model.IVendorDataService.GetVendorDisqualifications
            Return Service.GetVendorDisqualifications(VendorID)
        End Function

        Public Function SaveVendorDisqualification(Disqualification As Model.VendorDisqualification) As Integer Implements Model.IVendorDataService.SaveVendorDisqualification
            Return Service.SaveVendorDisqualification(Disqualification)
        End Function

        ''' <summary>
        ''' Only the VendorID is sent. The VendorAuthorization returned comes from the service.
        ''' </summary>
        Public Function BeginVendorReauthorization(VendorID As Integer) As Model.VendorAuthorization Implements Model.IVendorDataService.BeginVendorReauthorization
            Return Service.BeginVendorReauthorization(VendorID)
        End Function

        Public Function GetOpenMonitoringVisitCount(VendorID As Integer) As Integer Implements Model.IVendorDataService.GetOpenMonitoringVisitCount
            Return Service.GetOpenMonitoringVisitCount(VendorID)
        End Function

        Public Function GetUniqueParticipantsServed(VendorID As Integer) As Integer Implements Model.IVendorDataService.GetUniqueParticipantsServed
            Return Service.GetUniqueParticipantsServed(VendorID)
        End Function

        Public Function GetCurrentPeerGroupAssignment(VendorID As Integer) As Model.VendorPeerGroupAssignment Implements Model.IVendorDataService.GetCurrentPeerGroupAssignment
            Return Service.GetCurrentPeerGroupAssignment(VendorID)
        End Function

        Public Function GetCountOfAllAuthorizedVendors(StateAgencyID As Integer) As Integer Implements Model.IVendorDataService.GetCountOfAllAuthorizedVendors
            Return Service.GetCountOfAllAuthorizedVendors(StateAgencyID)
        End Function

        ''' <summary>
        ''' The whole list is sent in one call, with no per-item result returned.
        ''' </summary>
        Public Sub SaveVendorPeerGroupAssignments(Assignments As List(Of Model.VendorPeerGroupAssignment)) Implements Model.IVendorDataService.SaveVendorPeerGroupAssignments
            Service.SaveVendorPeerGroupAssignments(Assignments)
        End Sub

        Public Function GetVendorCountByPeerGroup(PeerGroupID As Integer) As Integer Implements Model.IVendorDataService.GetVendorCountByPeerGroup
            Return Service.GetVendorCountByPeerGroup(PeerGroupID)
        End Function

        Public Function GetAssessedVendorViolationsForMonitorVisit(MonitoringVisitID As Integer) As List(Of Model.VendorViolation) Implements Model.IVendorDataService.GetAssessedVendorViolationsForMonitorVisit
            Return Service.GetAssessedVendorViolationsForMonitorVisit(MonitoringVisitID)
        End Function

        ''' <summary>
        ''' Both IDs are needed to identify what to remove. The call returns nothing.
        ''' </summary>
        Public Sub DeleteVendorViolationForMonitorVisit(MonitoringVisitID As Integer, VendorViolationID As Integer) Implements Model.IVendorDataService.DeleteVendorViolationForMonitorVisit
            Service.DeleteVendorViolationForMonitorVisit(MonitoringVisitID, VendorViolationID)
        End Sub

        Public Function GetTotalCurrentSanctionPoints(VendorID As Integer) As Integer Implements Model.IVendorDataService.GetTotalCurrentSanctionPoints
            Return Service.GetTotalCurrentSanctionPoints(VendorID)
        End Function

        Public Function SearchPriceSurveys(Search As Model.PriceSurveySearch) As List(Of Model.PriceSurveySearchResult) Implements Model.IVendorDataService.SearchPriceSurveys
            Return Service.SearchPriceSurveys(Search)
        End Function

        Public Function SaveVendorRiskAnalysisFISetting(Setting As Model.VendorRiskAnalysisFISetting) As Integer Implements Model.IVendorDataService.SaveVendorRiskAnalysisFISetting
            Return Service.SaveVendorRiskAnalysisFISetting(Setting)
        End Function

        Public Function GetVendorRiskAnalysisFITypes() As List(Of Model.VendorRiskAnalysisFIType) Implements Model.IVendorDataService.GetVendorRiskAnalysisFITypes
            Return Service.GetVendorRiskAnalysisFITypes()
        End Function

        Public Function GetCurrentVendorRiskAnalysisFISetting() As Model.VendorRiskAnalysisFISetting Implements Model.IVendorDataService.GetCurrentVendorRiskAnalysisFISetting
            Return Service.GetCurrentVendorRiskAnalysisFISetting()
        End Function

        ''' <summary>
        ''' The filter is sent whole. The list of analyses comes back unchanged.
        ''' </summary>
        Public Function RunVendorRiskAnalysis(Filter As Model.VendorHighRiskAnalysisFilter) As List(Of Model.VendorToVendorRiskAnalysis) Implements Model.IVendorDataService.RunVendorRiskAnalysis
            Return Service.RunVendorRiskAnalysis(Filter)
        End Function

        Public Function SaveVendorRiskAnalysis(Analysis As Model.VendorRiskAnalysis) As Integer Implements Model.IVendorDataService.SaveVendorRiskAnalysis
            Return Service.SaveVendorRiskAnalysis(Analysis)
        End Function

        ''' <summary>
        ''' The vendor IDs go as one list, together with the analysis ID and the opening user's ID.
        ''' </summary>
        Public Sub CreateRiskAnalysisInvestigations(VendorRiskAnalysisID As Integer, VendorIDs As List(Of Integer), OpenedByAppUserID As Integer) Implements Model.IVendorDataService.CreateRiskAnalysisInvestigations
            Service.CreateRiskAnalysisInvestigations(VendorRiskAnalysisID, VendorIDs, OpenedByAppUserID)
        End Sub

        Public Function GetMassPeerGroupEvalList() As List(Of Model.MassPeerGroupEvalItem) Implements Model.IVendorDataService.GetMassPeerGroupEvalList
            Return Service.GetMassPeerGroupEvalList()
        End Function

        Public Function GetOverpaidFoodInstrument(FoodInstrumentID As Integer) As Model.FoodInstrument Implements Model.IVendorDataService.GetOverpaidFoodInstrument
            Return Service.GetOverpaidFoodInstrument(FoodInstrumentID)
        End Function

        Public Sub SaveFoodInstrumentOverpaymentComms(Notices As List(Of Model.FoodInstrumentOverpaymentComm)) Implements Model.IVendorDataService.SaveFoodInstrumentOverpaymentComms
            Service.SaveFoodInstrumentOverpaymentComms(Notices)
        End Sub

        ''' <summary>
        ''' Either end of the date window may be Nothing and is forwarded that way.
        ''' </summary>
        Public Function GetVendorFoodInstrumentOverpayments(StartDate As Date?, EndDate As Date?) As List(Of Model.VendorPriceSurveyOverpayment) Implements Model.IVendorDataService.GetVendorFoodInstrumentOverpayments
            Return Service.GetVendorFoodInstrumentOverpayments(StartDate, EndDate)
        End Function

        ''' <summary>
        ''' VendorID and the dates are nullable, but Redeemed and IsEBT are plain Booleans. Those
        ''' two are always sent with a definite value.
        ''' </summary>
        Public Function SearchComplianceBuyItems(VendorID As Integer?, StartDate As Date?, EndDate As Date?, Redeemed As Boolean, IsEBT As Boolean) As List(Of Model.ComplianceBuySearchResult) Implements Model.IVendorDataService.SearchComplianceBuyItems
            Return Service.SearchComplianceBuyItems(VendorID, StartDate, EndDate, Redeemed, IsEBT)
        End Function

        ''' <summary>
        ''' Returns unnamed Date pairs, read by position as Item1 and Item2.
        ''' </summary>
        Public Function GetMockParticipantDatesToSpend(MockParticipantID As Integer) As List(Of Tuple(Of Date, Date)) Implements Model.IVendorDataService.GetMockParticipantDatesToSpend
            Return Service.GetMockParticipantDatesToSpend(MockParticipantID)
        End Function

        Public Function GetLatestMockParticipantCardIssuance(MockParticipantID As Integer) As Model.CardIssuance Implements Model.IVendorDataService.GetLatestMockParticipantCardIssuance
            Return Service.GetLatestMockParticipantCardIssuance(MockParticipantID)
        End Function

        ''' <summary>
        ''' The card number string is forwarded untouched along with the three IDs. The CardIssuance
        ''' returned comes from the service.
        ''' </summary>
        Public Function IssueMockParticipantCard(CardNumber As String, MockParticipantID As Integer, ProductTypeID As Integer, IssuedByAppUserID As Integer) As Model.CardIssuance Implements Model.IVendorDataService.IssueMockParticipantCard
            Return Service.IssueMockParticipantCard(CardNumber, MockParticipantID, ProductTypeID, IssuedByAppUserID)
        End Function

        Public Function GetUpcPriceSurveyStatistics(UPCID As Integer) As Model.UpcPriceSurveyStatistics Implements Model.IVendorDataService.GetUpcPriceSurveyStatistics
            Return Service.GetUpcPriceSurveyStatistics(UPCID)
        End Function

        Public Function GetPriceSurveyCascadeVendors(PeerGroupID As Integer, VendorID As Integer, EffectiveDate As Date?) As List(Of Model.VendorSearchResult) Implements Model.IVendorDataService.GetPriceSurveyCascadeVendors
            Return Service.GetPriceSurveyCascadeVendors(PeerGroupID, VendorID, EffectiveDate)
        End Function

        ''' <summary>
        ''' The codes go as one list of strings. The wrapper neither trims nor de-duplicates them.
        ''' </summary>
        Public Function GetUPCsByCodes(Codes As List(Of String)) As List(Of Model.UPC) Implements Model.IVendorDataService.GetUPCsByCodes
            Return Service.GetUPCsByCodes(Codes)
        End Function

        ''' <summary>
        ''' AsOf is required. This call and RemoveEndedSanctionDisqualifications below are
        ''' independent calls, and the wrapper imposes no order between them.
        ''' </summary>
        Public Sub ApplySanctionDisqualifications(AsOf As Date) Implements Model.IVendorDataService.ApplySanctionDisqualifications
            Service.ApplySanctionDisqualifications(AsOf)
        End Sub

        Public Sub RemoveEndedSanctionDisqualifications(AsOf As Date) Implements Model.IVendorDataService.RemoveEndedSanctionDisqualifications
            Service.RemoveEndedSanctionDisqualifications(AsOf)
        End Sub

    End Class

End Namespace
