Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the finance data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FinanceDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFinanceDataService)
        Implements Model.IFinanceDataService

        ''' <summary>
        ''' Takes no arguments and hands the fixed text "FinanceService" to the base constructor.
        ''' This class declares no fields, so the only state it depends on is whatever
        ''' DataServiceWrapperBase holds, and every member below reaches the service through the
        ''' inherited Service member.
        ''' </summary>
        Public Sub New()
            ' The MyBase.New call has to stay the first statement of the constructor, as VB
            ' requires. Nothing else in this class reads the string, so changing it affects only
            ' what the base receives.
            MyBase.New("FinanceService")
        End Sub

        ''' <summary>
        ''' Returns the service's Boolean unchanged. All four arguments are forwarded in declaration
        ''' order, and a Nothing or empty AllocationName is passed along without any check here.
        ''' </summary>
        Public Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean Implements Model.IFinanceDataService.IsDuplicateCaseloadTrialAllocationName
            ' No member of this class catches anything. Any exception raised by the Service call
            ' reaches the caller as is, here and in every method below.
            Return Service.IsDuplicateCaseloadTrialAllocationName(StateAgencyID, AllocationName, IsStateAgency, AgencyID)
        End Function

        ''' <summary>
        ''' Returns the Byte() content from the service for one month and file name. The similarly
        ''' named GetFNS798ReportByParticipationMonthID further down returns a list of report
        ''' records instead of content.
        ''' </summary>
        Public Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte() Implements Model.IFinanceDataService.GetFNS798Report
            Return Service.GetFNS798Report(ParticipationMonthID, FileName)
        End Function

        ''' <summary>
        ''' Keys on FiscalYearID plus AllocationName, the same pair GetCaseloadTrialClinic uses. The
        ''' list comes back exactly as the service built it, with no filtering or sorting added
        ''' here.
        ''' </summary>
        Public Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of Model.CaseloadTrialLocalAgency) Implements Model.IFinanceDataService.GetCaseloadTrialLocalAgency
            Return Service.GetCaseloadTrialLocalAgency(FiscalYearID, AllocationName)
        End Function

        ''' <summary>
        ''' Same argument pair as GetCaseloadTrialLocalAgency, but returns clinic rows. The wrapper
        ''' adds no ordering, so callers that need a sort must apply it themselves.
        ''' </summary>
        Public Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of Model.CaseloadTrialClinic) Implements Model.IFinanceDataService.GetCaseloadTrialClinic
            Return Service.GetCaseloadTrialClinic(FiscalYearID, AllocationName)
        End Function

        ''' <summary>
        ''' Takes no arguments, so any narrowing of the invoice transactions can only happen on the
        ''' service side. The list is returned as received.
        ''' </summary>
        Public Function GetStateAgencyInvoiceTransactions() As List(Of Model.StateAgencyInvoice) Implements Model.IFinanceDataService.GetStateAgencyInvoiceTransactions
            Return Service.GetStateAgencyInvoiceTransactions()
        End Function

        ' Fiscal years
        Public Function GetFiscalYears() As List(Of Model.FiscalYear) Implements Model.IFinanceDataService.GetFiscalYears
            ' This class caches nothing, so each call to GetFiscalYears goes through Service again
            ' and reflects the service's current data.
            Return Service.GetFiscalYears()
        End Function

        Public Function SaveFiscalYear(FiscalYear As Model.FiscalYear) As Integer Implements Model.IFinanceDataService.SaveFiscalYear
            ' Returns the service's Integer result directly. This method neither reads nor changes
            ' any property of the FiscalYear argument before sending it.
            Return Service.SaveFiscalYear(FiscalYear)
        End Function

        ' Caseload allocations
        Public Function GetCaseloadStateAgencies(FiscalYearID As Integer) As List(Of Model.CaseloadStateAgency) Implements Model.IFinanceDataService.GetCaseloadStateAgencies
            ' Only FiscalYearID is forwarded. Unlike the trial variants, no allocation name
            ' narrows the result.
            Return Service.GetCaseloadStateAgencies(FiscalYearID)
        End Function

        Public Function SaveCaseloadStateAgency(Caseload As Model.CaseloadStateAgency) As Integer Implements Model.IFinanceDataService.SaveCaseloadStateAgency
            ' The Integer from the service is returned without interpretation. The Caseload object
            ' is forwarded as received, with no validation here.
            Return Service.SaveCaseloadStateAgency(Caseload)
        End Function

        Public Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadTrialStateAgency) Implements Model.IFinanceDataService.GetCaseloadTrialStateAgencies
            ' The parameter is named TrialAllocationName here, while the neighbouring trial
            ' getters call it AllocationName. Both are forwarded positionally in the same slot.
            Return Service.GetCaseloadTrialStateAgencies(FiscalYearID, TrialAllocationName)
        End Function

        Public Function SaveCaseloadTrialStateAgency(Trial As Model.CaseloadTrialStateAgency) As Integer Implements Model.IFinanceDataService.SaveCaseloadTrialStateAgency
            ' Returns the service's Integer untouched. Any check for a duplicate allocation name
            ' is not made here; IsDuplicateCaseloadTrialAllocationName is a separate call the
            ' caller must make itself.
            Return Service.SaveCaseloadTrialStateAgency(Trial)
        End Function

        Public Function GetCaseloadTrialAllocations(StateAgencyID As Integer) As List(Of Model.CaseloadTrialAllocation) Implements Model.IFinanceDataService.GetCaseloadTrialAllocations
            ' Keyed by StateAgencyID alone, not by fiscal year, so the list can span whatever
            ' years the service includes.
            Return Service.GetCaseloadTrialAllocations(StateAgencyID)
        End Function

        Public Function GetLevelInfoByID(ID As Integer) As Model.LevelInfo Implements Model.IFinanceDataService.GetLevelInfoByID
            ' Returns the single LevelInfo from the service. If the service yields Nothing for an
            ' unknown ID, that Nothing reaches the caller unchanged.
            Return Service.GetLevelInfoByID(ID)
        End Function

        Public Function GetLevelInfos(FiscalYearID As Integer) As List(Of Model.LevelInfo) Implements Model.IFinanceDataService.GetLevelInfos
            ' FiscalYearID-scoped counterpart of GetCurrentStateLevelInfos. Which year counts as
            ' current for that method is decided by the service, not here.
            Return Service.GetLevelInfos(FiscalYearID)
        End Function

        Public Function GetCurrentStateLevelInfos() As List(Of Model.LevelInfo) Implements Model.IFinanceDataService.GetCurrentStateLevelInfos
            ' Takes no arguments. The choice of the current year happens entirely on the service
            ' side.
            Return Service.GetCurrentStateLevelInfos()
        End Function

        Public Function GetPreviousStateFiscalYearsWithLevelInfo() As List(Of Model.FiscalYear) Implements Model.IFinanceDataService.GetPreviousStateFiscalYearsWithLevelInfo
            ' Returns FiscalYear objects rather than LevelInfo rows. Callers use these years to
            ' pick a FiscalYearID for GetLevelInfos.
            Return Service.GetPreviousStateFiscalYearsWithLevelInfo()
        End Function

        Public Function SaveLevelInfo(Info As Model.LevelInfo) As Integer Implements Model.IFinanceDataService.SaveLevelInfo
            ' Forwards the LevelInfo and returns the service's Integer, with no local change to
            ' Info.
            Return Service.SaveLevelInfo(Info)
        End Function

        Public Function DeleteLevelInfo(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteLevelInfo
            ' The Boolean result is the service's own answer. The wrapper does not translate a
            ' missing ID into False or throw on it.
            Return Service.DeleteLevelInfo(ID)
        End Function

        Public Function ReplaceLevelCode(FiscalYearID As Integer, Level As Integer, ExistingCodeID As Integer, ReplaceCodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Boolean Implements Model.IFinanceDataService.ReplaceLevelCode
            ' Six arguments go through in the same order: FiscalYearID, Level, ExistingCodeID,
            ' ReplaceCodeID, IsExpense, IsRevenue. Swapping the two code IDs or the two flags at a
            ' call site would silently send the opposite request, because nothing here checks
            ' them.
            Return Service.ReplaceLevelCode(FiscalYearID, Level, ExistingCodeID, ReplaceCodeID, IsExpense, IsRevenue)
        End Function

        Public Function SaveStateAccountingTransaction(Transaction As Model.StateAccountingTransaction) As Integer Implements Model.IFinanceDataService.SaveStateAccountingTransaction
            ' Forwards a posted-transaction object and returns the service's Integer. The separate
            ' pre-transaction save is SaveStateAccountingPreTransaction.
            Return Service.SaveStateAccountingTransaction(Transaction)
        End Function

        Public Function GetStateAccountingTransactionByID(ID As Integer) As Model.StateAccountingTransaction Implements Model.IFinanceDataService.GetStateAccountingTransactionByID
            ' Returns whatever single transaction the service yields for the ID, including
            ' Nothing.
            Return Service.GetStateAccountingTransactionByID(ID)
        End Function

        Public Function GetStateAccountingTransactionsByAccountingString(AccountingString As String) As List(Of Model.StateAccountingTransaction) Implements Model.IFinanceDataService.GetStateAccountingTransactionsByAccountingString
            ' The AccountingString is passed exactly as given, with no trimming or case change, so
            ' any matching rules belong to the service.
            Return Service.GetStateAccountingTransactionsByAccountingString(AccountingString)
        End Function

        Public Function GetExpenditureDetails(AgencyID As Integer, IsLocalAgency As Boolean, FundID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.StateAccountingTransaction) Implements Model.IFinanceDataService.GetExpenditureDetails
            ' StartDate and EndDate are forwarded without checking that StartDate is not after
            ' EndDate. IsLocalAgency tells the service how to read AgencyID; the wrapper attaches
            ' no meaning to it.
            Return Service.GetExpenditureDetails(AgencyID, IsLocalAgency, FundID, StartDate, EndDate)
        End Function

        Public Function SaveStateAccountingPreTransaction(PreTransaction As Model.StateAccountingPreTransaction) As Integer Implements Model.IFinanceDataService.SaveStateAccountingPreTransaction
            ' Pre-transactions have their own save, delete, get-by-ID and date-range methods,
            ' which sit together below.
            Return Service.SaveStateAccountingPreTransaction(PreTransaction)
        End Function

        Public Function DeleteStateAccountingPreTransaction(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteStateAccountingPreTransaction
            ' The Boolean comes from the service unchanged.
            Return Service.DeleteStateAccountingPreTransaction(ID)
        End Function

        Public Function GetStateAccountingPreTransactionByID(ID As Integer) As Model.StateAccountingPreTransaction Implements Model.IFinanceDataService.GetStateAccountingPreTransactionByID
            ' Returns Nothing to the caller if the service does.
            Return Service.GetStateAccountingPreTransactionByID(ID)
        End Function

        Public Function GetStateAccountingPreTransactionsInRange(StartDate As Date, EndDate As Date) As List(Of Model.StateAccountingPreTransaction) Implements Model.IFinanceDataService.GetStateAccountingPreTransactionsInRange
            ' Dates are forwarded as given. Whether the range ends are inclusive is decided by the
            ' service.
            Return Service.GetStateAccountingPreTransactionsInRange(StartDate, EndDate)
        End Function

        Public Function GetCaseloadLocalAgencies(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadLocalAgency) Implements Model.IFinanceDataService.GetCaseloadLocalAgencies
            ' Three arguments in the order StateAgencyID, FiscalYearID, TrialAllocationName. The
            ' trial name is passed even when it is Nothing, so one method serves both trial and
            ' non-trial lookups if the service accepts that.
            Return Service.GetCaseloadLocalAgencies(StateAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Function GetCaseloadClinics(StateAgencyID As Integer, LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadClinic) Implements Model.IFinanceDataService.GetCaseloadClinics
            ' Adds LocalAgencyID between StateAgencyID and FiscalYearID, so its argument order
            ' differs from GetCaseloadLocalAgencies by that one inserted value.
            Return Service.GetCaseloadClinics(StateAgencyID, LocalAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Function GetClinicCaseloadExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Decimal Implements Model.IFinanceDataService.GetClinicCaseloadExcludingLocalAgency
            ' Returns a single Decimal total computed by the service. The exclusion of
            ' LocalAgencyID is carried out there, not in this wrapper.
            Return Service.GetClinicCaseloadExcludingLocalAgency(LocalAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Sub SaveCaseloadLocalAgencies(Caseloads As List(Of Model.CaseloadLocalAgency)) Implements Model.IFinanceDataService.SaveCaseloadLocalAgencies
            ' A Sub, so the caller gets no ID or count back. The whole list goes in one call
            ' rather than one call per item.
            Service.SaveCaseloadLocalAgencies(Caseloads)
        End Sub

        Public Sub SaveCaseloadClinics(Caseloads As List(Of Model.CaseloadClinic), UpdateLocalAgencyCaseload As Boolean) Implements Model.IFinanceDataService.SaveCaseloadClinics
            ' UpdateLocalAgencyCaseload is passed through unchanged. Whether saving clinic rows
            ' also touches local agency totals depends only on that flag and the service.
            Service.SaveCaseloadClinics(Caseloads, UpdateLocalAgencyCaseload)
        End Sub

        Public Sub SaveCaseloadTrialLocalAgencies(Caseloads As List(Of Model.CaseloadTrialLocalAgency)) Implements Model.IFinanceDataService.SaveCaseloadTrialLocalAgencies
            ' Trial counterpart of SaveCaseloadLocalAgencies. It sends the whole list in one call
            ' and returns nothing.
            Service.SaveCaseloadTrialLocalAgencies(Caseloads)
        End Sub

        Public Sub SaveCaseloadTrialClinics(Caseloads As List(Of Model.CaseloadTrialClinic), UpdateLocalAgencyCaseload As Boolean) Implements Model.IFinanceDataService.SaveCaseloadTrialClinics
            ' Trial counterpart of SaveCaseloadClinics, carrying the same
            ' UpdateLocalAgencyCaseload flag through to the service.
            Service.SaveCaseloadTrialClinics(Caseloads, UpdateLocalAgencyCaseload)
        End Sub

        ' Food-benefit and M-O operations
        Public Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Model.MonthEndClose Implements Model.IFinanceDataService.GetMonthEndCloseByParticipationMonth
            ' The first parameter is named ID but feeds the participation month lookup together
            ' with StateAgencyID. Both are forwarded in that order.
            Return Service.GetMonthEndCloseByParticipationMonth(ID, StateAgencyID)
        End Function

        Public Function GetFoodBenefitDetails(Month As Model.ParticipationMonth, StateAgencyID As Integer) As List(Of List(Of Model.CatHelper)) Implements Model.IFinanceDataService.GetFoodBenefitDetails
            ' Passes a whole ParticipationMonth object rather than its ID. The nested List(Of
            ' List(Of CatHelper)) shape is produced by the service and returned unchanged.
            Return Service.GetFoodBenefitDetails(Month, StateAgencyID)
        End Function

        Public Function GetLastClosedMonth(GetStateAgencyID As Integer) As Model.MonthEndClose Implements Model.IFinanceDataService.GetLastClosedMonth
            ' The parameter really is named GetStateAgencyID. It is forwarded as the only
            ' argument, and a Nothing result reaches the caller as is.
            Return Service.GetLastClosedMonth(GetStateAgencyID)
        End Function

        Public Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of Model.MonthEndClose) Implements Model.IFinanceDataService.GetAllClosedMonths
            ' Uses the same oddly named GetStateAgencyID parameter as GetLastClosedMonth, and
            ' returns every closed month the service lists.
            Return Service.GetAllClosedMonths(GetStateAgencyID)
        End Function

        Public Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer) Implements Model.IFinanceDataService.GetClosedParticipationMonthIDs
            ' Returns plain Integer IDs rather than MonthEndClose objects, for callers that only
            ' need membership checks.
            Return Service.GetClosedParticipationMonthIDs(StateAgencyID)
        End Function

        Public Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of Model.SortDescription), Filter As Model.MedicaidBillingDetailFilter) As List(Of Model.MedicaidBillingDetail) Implements Model.IFinanceDataService.GetPage
            ' StartRecord and RecordCount are forwarded with no bounds checks, so zero, negative
            ' or oversized values reach the service. The SortFields list and Filter go along
            ' unchanged.
            Return Service.GetPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Function GetRecordCount(Filter As Model.MedicaidBillingDetailFilter) As Integer Implements Model.IFinanceDataService.GetRecordCount
            ' Counterpart of GetPage. It takes only the Filter, so the total it returns does not
            ' depend on any sort order.
            Return Service.GetRecordCount(Filter)
        End Function

        Public Function GetPreviews(PageSize As Integer, RecordCount As Integer, SortFields As List(Of Model.SortDescription), Filter As Model.MedicaidBillingDetailFilter) As Dictionary(Of Integer, String) Implements Model.IFinanceDataService.GetPreviews
            ' Takes PageSize and RecordCount together with the same sort and filter types as
            ' GetPage. The Integer-to-String dictionary is built by the service and passed back
            ' untouched.
            Return Service.GetPreviews(PageSize, RecordCount, SortFields, Filter)
        End Function

        Public Function SaveStatuses(UpdatedDetails As Dictionary(Of Integer, Model.Lookup.MedicaidBillingDetailStatus.Status)) As Integer Implements Model.IFinanceDataService.SaveStatuses
            ' The dictionary maps an Integer key to a MedicaidBillingDetailStatus.Status value and
            ' goes to the service in one call. The Integer result is returned without
            ' interpretation.
            Return Service.SaveStatuses(UpdatedDetails)
        End Function

        Public Function GetFileDates() As Dictionary(Of Integer, Date) Implements Model.IFinanceDataService.GetFileDates
            ' Returns the service's Integer-to-Date dictionary. An empty dictionary is passed back
            ' as empty, not turned into Nothing.
            Return Service.GetFileDates()
        End Function

        Public Function GetByID(ID As Integer) As Model.MedicaidBillingFile Implements Model.IFinanceDataService.GetByID
            ' Billing-file lookup. Despite the generic name GetByID, it returns a
            ' MedicaidBillingFile.
            Return Service.GetByID(ID)
        End Function

        Public Function GetFiltered(Filter As Model.MedicaidBillingFileFilter) As List(Of Model.MedicaidBillingFile) Implements Model.IFinanceDataService.GetFiltered
            ' Takes the file filter type, not the detail filter used by GetPage and
            ' GetRecordCount.
            Return Service.GetFiltered(Filter)
        End Function

        Public Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.MonthlyTotalWICCategory) Implements Model.IFinanceDataService.GetMonthlyTotalWICCategoriesInRange
            ' Three arguments in the order StateAgencyID, StartDate, EndDate. No date validation
            ' is done here.
            Return Service.GetMonthlyTotalWICCategoriesInRange(StateAgencyID, StartDate, EndDate)
        End Function

        ' Funds and grants
        Public Function GetAllFunds() As List(Of Model.Fund) Implements Model.IFinanceDataService.GetAllFunds
            ' Returns every fund the service lists. GetFundsExclude further down is a separate
            ' call with its own result.
            Return Service.GetAllFunds()
        End Function

        Public Function GetFundByID(ID As Integer) As Model.Fund Implements Model.IFinanceDataService.GetFundByID
            ' Returns Nothing to the caller if the service finds no fund for the ID.
            Return Service.GetFundByID(ID)
        End Function

        Public Function GetFundByLevelInfoID(LevelInfoID As Integer) As Model.Fund Implements Model.IFinanceDataService.GetFundByLevelInfoID
            ' Looks up a fund through a LevelInfo ID instead of a fund ID. The wrapper does no
            ' lookup of its own.
            Return Service.GetFundByLevelInfoID(LevelInfoID)
        End Function

        Public Function GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer, FiscalYearID As Integer?, AsOf As Date?) As Integer Implements Model.IFinanceDataService.GetFundIDByExpenseRevenueCategory
            ' FiscalYearID and AsOf are both Integer?/Date? and are forwarded even when both are
            ' Nothing. Choosing between them is the service's job.
            Return Service.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID, FiscalYearID, AsOf)
        End Function

        Public Function GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer) As List(Of Integer) Implements Model.IFinanceDataService.GetAllFundIDsByExpenseRevenueCategory
            ' Returns every fund ID the service maps to the category, unlike
            ' GetFundIDByExpenseRevenueCategory, which yields one.
            Return Service.GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID)
        End Function

        Public Function GetFundBreakdownByFiscalYear(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Tuple(Of String, Decimal)) Implements Model.IFinanceDataService.GetFundBreakdownByFiscalYear
            ' The order here is FundID, FiscalYearID, StateAgencyID. Each Tuple(Of String,
            ' Decimal) is returned as the service built it.
            Return Service.GetFundBreakdownByFiscalYear(FundID, FiscalYearID, StateAgencyID)
        End Function

        Public Function GetFundAmountByFiscalYear(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal Implements Model.IFinanceDataService.GetFundAmountByFiscalYear
            ' Argument order differs from GetFundBreakdownByFiscalYear. Here StateAgencyID comes
            ' first, so a call GetFundAmountByFiscalYear(5, 12, 3) sends StateAgencyID 5, FundID
            ' 12 and FiscalYearID 3.
            Return Service.GetFundAmountByFiscalYear(StateAgencyID, FundID, FiscalYearID)
        End Function

        Public Function SaveGrant(Grant As Model.Grant) As Integer Implements Model.IFinanceDataService.SaveGrant
            ' Returns the service's Integer result, with no change made to Grant here.
            Return Service.SaveGrant(Grant)
        End Function

        Public Function GetAllGrants(GrantTypeID As Integer, GrantYear As Integer) As List(Of Model.Grant) Implements Model.IFinanceDataService.GetAllGrants
            ' Both filters are plain Integers, so there is no "any" value in this signature.
            ' Whatever the caller passes is sent as is.
            Return Service.GetAllGrants(GrantTypeID, GrantYear)
        End Function

        Public Sub FinishSoftDeletionOfGrant(GrantID As Integer) Implements Model.IFinanceDataService.FinishSoftDeletionOfGrant
            ' A Sub: completion is signalled only by returning without an exception.
            Service.FinishSoftDeletionOfGrant(GrantID)
        End Sub

        ' FNS-798 reports
        Public Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of Model.FNS798Report) Implements Model.IFinanceDataService.GetFNS798ReportByParticipationMonthID
            ' Returns report records for a month, not file bytes. Use GetFNS798Report for the
            ' bytes.
            Return Service.GetFNS798ReportByParticipationMonthID(ParticipationMonthID)
        End Function

        Public Function SaveFNS798Report(Report As Model.FNS798Report, Content As Byte()) As Integer Implements Model.IFinanceDataService.SaveFNS798Report
            ' Sends the report record and its Byte() content in one call, so both reach the
            ' service together.
            Return Service.SaveFNS798Report(Report, Content)
        End Function

        ' Forecast components
        Public Function GetAllFoodCostInflationForecastComponents() As List(Of Model.ForecastComponentFoodCostInflation) Implements Model.IFinanceDataService.GetAllFoodCostInflationForecastComponents
            ' Returns the full list of food cost inflation components, with no paging or
            ' filtering.
            Return Service.GetAllFoodCostInflationForecastComponents()
        End Function

        Public Function SaveForecastComponentFoodCostInflation(Component As Model.ForecastComponentFoodCostInflation) As Model.ForecastComponentFoodCostInflation Implements Model.IFinanceDataService.SaveForecastComponentFoodCostInflation
            ' Returns a ForecastComponentFoodCostInflation object rather than an Integer. The
            ' wrapper does not copy anything back into Component, so callers must take the saved
            ' state from the return value.
            Return Service.SaveForecastComponentFoodCostInflation(Component)
        End Function

        Public Function DeleteForecastComponentFoodCostInflation(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentFoodCostInflation
            ' The Boolean result is the service's answer, forwarded unchanged.
            Return Service.DeleteForecastComponentFoodCostInflation(ID)
        End Function

        Public Function DeleteForecastComponentFoodCategoryInflation(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentFoodCategoryInflation
            ' Deletes a food category inflation component by ID and returns the service's Boolean.
            Return Service.DeleteForecastComponentFoodCategoryInflation(ID)
        End Function

        Public Function GetAllRebateContractChangeForecastComponents() As List(Of Model.ForecastComponentRebateContractChange) Implements Model.IFinanceDataService.GetAllRebateContractChangeForecastComponents
            ' Returns every rebate contract change component the service lists.
            Return Service.GetAllRebateContractChangeForecastComponents()
        End Function

        Public Function SaveForecastComponentRebateContractChange(Component As Model.ForecastComponentRebateContractChange) As Model.ForecastComponentRebateContractChange Implements Model.IFinanceDataService.SaveForecastComponentRebateContractChange
            ' Like the other forecast component saves, it returns the service's object, and
            ' Component itself is left as the caller passed it.
            Return Service.SaveForecastComponentRebateContractChange(Component)
        End Function

        Public Function DeleteForecastComponentRebateContractChange(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentRebateContractChange
            ' Forwards the ID and returns the Boolean from the service.
            Return Service.DeleteForecastComponentRebateContractChange(ID)
        End Function

        Public Function GetAllWaitListForecastComponents() As List(Of Model.ForecastComponentWaitList) Implements Model.IFinanceDataService.GetAllWaitListForecastComponents
            ' Full list of wait list components, returned unchanged.
            Return Service.GetAllWaitListForecastComponents()
        End Function

        Public Function SaveForecastComponentWaitList(Component As Model.ForecastComponentWaitList) As Model.ForecastComponentWaitList Implements Model.IFinanceDataService.SaveForecastComponentWaitList
            ' The returned ForecastComponentWaitList is the only place the service's saved result
            ' appears; Component is not updated here.
            Return Service.SaveForecastComponentWaitList(Component)
        End Function

        Public Function DeleteForecastComponentWaitList(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentWaitList
            ' Returns the service's Boolean for the delete.
            Return Service.DeleteForecastComponentWaitList(ID)
        End Function

        Public Function SaveForecastComponentFoodBasket(Component As Model.ForecastComponentFoodBasket) As Model.ForecastComponentFoodBasket Implements Model.IFinanceDataService.SaveForecastComponentFoodBasket
            ' Returns the saved food basket object from the service. Its ID, if the service sets
            ' one, is what GetForecastComponentFoodPrescriptions takes as
            ' ForecastComponentFoodBasketID.
            Return Service.SaveForecastComponentFoodBasket(Component)
        End Function

        Public Function GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID As Integer) As List(Of Model.ForecastComponentFoodPrescription) Implements Model.IFinanceDataService.GetForecastComponentFoodPrescriptions
            ' Keyed by the food basket ID, so prescriptions are fetched per basket rather than all
            ' at once.
            Return Service.GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID)
        End Function

        Public Sub SaveForecastComponentFoodPrescriptions(Prescriptions As List(Of Model.ForecastComponentFoodPrescription)) Implements Model.IFinanceDataService.SaveForecastComponentFoodPrescriptions
            ' Sends the whole prescription list in one call and returns nothing. Failure shows
            ' only as an exception.
            Service.SaveForecastComponentFoodPrescriptions(Prescriptions)
        End Sub

        ' Fund year-end closings, conversions and allocations
        Public Function GetFundYearsEndClose(FundID As Integer?) As List(Of Model.FundYearEndClose) Implements Model.IFinanceDataService.GetFundYearsEndClose
            ' FundID is Integer? and is forwarded even when it is Nothing. Whether Nothing means
            ' all funds is decided by the service.
            Return Service.GetFundYearsEndClose(FundID)
        End Function

        Public Function SaveFundYearEndClose(Closing As Model.FundYearEndClose) As Integer Implements Model.IFinanceDataService.SaveFundYearEndClose
            ' Returns the service's Integer for the saved fund year-end close.
            Return Service.SaveFundYearEndClose(Closing)
        End Function

        Public Function GetFundConversionByID(ID As Integer) As Model.FundConversion Implements Model.IFinanceDataService.GetFundConversionByID
            ' Returns the single conversion, or Nothing if the service returns Nothing.
            Return Service.GetFundConversionByID(ID)
        End Function

        Public Function GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Model.FundConversion) Implements Model.IFinanceDataService.GetFundConversionsByFiscalYearAndStateAgency
            ' Order is FiscalYearID then StateAgencyID. The list comes back unchanged.
            Return Service.GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID, StateAgencyID)
        End Function

        Public Function SaveFundConversion(Conversion As Model.FundConversion) As Integer Implements Model.IFinanceDataService.SaveFundConversion
            ' The Integer result is forwarded without interpretation.
            Return Service.SaveFundConversion(Conversion)
        End Function

        Public Function SaveFundAllocation(Allocation As Model.FundAllocation) As Integer Implements Model.IFinanceDataService.SaveFundAllocation
            ' Saves one allocation. Earlier saves are listed by GetFundAllocationVersions with a
            ' Date per Integer key.
            Return Service.SaveFundAllocation(Allocation)
        End Function

        Public Function GetFundAllocationVersions(FundID As Integer, FiscalYearID As Integer) As Dictionary(Of Integer, Date) Implements Model.IFinanceDataService.GetFundAllocationVersions
            ' The Integer-to-Date dictionary is returned as the service builds it. Its keys can be
            ' passed as the Version argument of GetFundAllocationDetails.
            Return Service.GetFundAllocationVersions(FundID, FiscalYearID)
        End Function

        Public Function GetLatestFundAllocation(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?) As Model.FundAllocation Implements Model.IFinanceDataService.GetLatestFundAllocation
            ' LocalAgencyID is Integer? and forwarded as is, so Nothing is sent rather than a
            ' default number.
            Return Service.GetLatestFundAllocation(FundID, FiscalYearID, LocalAgencyID)
        End Function

        ' Forecast models
        Public Function GetAllForecastModels(StateAgencyID As Integer) As List(Of Model.ForecastModel) Implements Model.IFinanceDataService.GetAllForecastModels
            ' Only StateAgencyID is forwarded. The service decides which models belong to that
            ' agency.
            Return Service.GetAllForecastModels(StateAgencyID)
        End Function

        ' Fund allocation search
        Public Function GetFundAllocationDetails(FundID As Integer, FiscalYearID As Integer, Version As Integer, LocalAgencyID As Integer?, StateAgencyID As Integer?) As List(Of Model.FundAllocationDetailSearchResult) Implements Model.IFinanceDataService.GetFundAllocationDetails
            ' Five arguments in the order FundID, FiscalYearID, Version, LocalAgencyID,
            ' StateAgencyID. The last two are nullable and go through as Nothing when the caller
            ' leaves them empty.
            Return Service.GetFundAllocationDetails(FundID, FiscalYearID, Version, LocalAgencyID, StateAgencyID)
        End Function

        ' Participation and cost forecast components
        Public Function GetAllForecastComponentParticipationTrendByMonths() As List(Of Model.ForecastComponentParticipationTrendByMonth) Implements Model.IFinanceDataService.GetAllForecastComponentParticipationTrendByMonths
            ' Returns the full list of participation trend components, with no arguments to narrow
            ' it.
            Return Service.GetAllForecastComponentParticipationTrendByMonths()
        End Function

        Public Function DeleteForecastComponentParticipationTrendByMonth(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentParticipationTrendByMonth
            ' Returns the service's Boolean for the delete.
            Return Service.DeleteForecastComponentParticipationTrendByMonth(ID)
        End Function

        Public Function GetAllForecastComponentSeasonalityFoodCosts() As List(Of Model.ForecastComponentSeasonalityFoodCost) Implements Model.IFinanceDataService.GetAllForecastComponentSeasonalityFoodCosts
            ' Returns every seasonality food cost component as listed by the service.
            Return Service.GetAllForecastComponentSeasonalityFoodCosts()
        End Function

        Public Function DeleteForecastComponentSeasonalityFoodCost(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentSeasonalityFoodCost
            ' Deletes by ID and returns the service's Boolean.
            Return Service.DeleteForecastComponentSeasonalityFoodCost(ID)
        End Function

        Public Function GetAllForecastComponentExternalFactors() As List(Of Model.ForecastComponentExternalFactor) Implements Model.IFinanceDataService.GetAllForecastComponentExternalFactors
            ' Returns all external factor components unchanged.
            Return Service.GetAllForecastComponentExternalFactors()
        End Function

        Public Function DeleteForecastComponentExternalFactor(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentExternalFactor
            ' The Boolean result is forwarded as the service gave it.
            Return Service.DeleteForecastComponentExternalFactor(ID)
        End Function

        Public Function GetAllForecastComponentParticipationGrowths() As List(Of Model.ForecastComponentParticipationGrowth) Implements Model.IFinanceDataService.GetAllForecastComponentParticipationGrowths
            ' List only. This class has no save or delete for participation growth components.
            Return Service.GetAllForecastComponentParticipationGrowths()
        End Function

        Public Function GetFirstLevelDescription(IsExpense As Boolean) As Model.LevelDescription Implements Model.IFinanceDataService.GetFirstLevelDescription
            ' IsExpense picks between the expense and the other description on the service side.
            ' The wrapper only forwards the flag.
            Return Service.GetFirstLevelDescription(IsExpense)
        End Function

        Public Function GetAlgorithm(ID As Integer) As Model.Algorithm Implements Model.IFinanceDataService.GetAlgorithm
            ' Returns the single Algorithm for the ID, or Nothing if the service returns Nothing.
            Return Service.GetAlgorithm(ID)
        End Function

        Public Function GetAlgorithmsByAlgorithmDomainID(DomainID As Integer, IncludeCustom As Boolean) As List(Of Model.Algorithm) Implements Model.IFinanceDataService.GetAlgorithmsByAlgorithmDomainID
            ' IncludeCustom is passed through, so the same call returns a narrower or wider list
            ' depending only on that flag and the service.
            Return Service.GetAlgorithmsByAlgorithmDomainID(DomainID, IncludeCustom)
        End Function

        Public Function SaveAlgorithm(Algorithm As Model.Algorithm) As Integer Implements Model.IFinanceDataService.SaveAlgorithm
            ' Returns the service's Integer, with no change made to the Algorithm argument here.
            Return Service.SaveAlgorithm(Algorithm)
        End Function

        Public Sub DeleteAlgorithm(ID As Integer) Implements Model.IFinanceDataService.DeleteAlgorithm
            ' A Sub: the caller learns of failure only through an exception.
            Service.DeleteAlgorithm(ID)
        End Sub

        Public Function GetStateAccountingYearEndConversions(FiscalYearID As Integer, IsBackSpend As Boolean) As List(Of Model.StateAccountingYearEndConversion) Implements Model.IFinanceDataService.GetStateAccountingYearEndConversions
            ' IsBackSpend splits the conversions into two sets on the service side. The flag is
            ' forwarded unchanged.
            Return Service.GetStateAccountingYearEndConversions(FiscalYearID, IsBackSpend)
        End Function

        Public Function SaveStateAccountingYearEndConversion(Conversion As Model.StateAccountingYearEndConversion) As Integer Implements Model.IFinanceDataService.SaveStateAccountingYearEndConversion
            ' Returns the Integer from the service for the saved conversion.
            Return Service.SaveStateAccountingYearEndConversion(Conversion)
        End Function

        Public Function GetAllLevel1() As List(Of Model.Level1) Implements Model.IFinanceDataService.GetAllLevel1
            ' The four level types each have their own get-all and save pair below, all with the
            ' same one-line shape.
            Return Service.GetAllLevel1()
        End Function

        Public Function SaveLevel1(Level As Model.Level1) As Integer Implements Model.IFinanceDataService.SaveLevel1
            ' Returns the service's Integer for the saved Level1.
            Return Service.SaveLevel1(Level)
        End Function

        Public Function GetAllLevel2() As List(Of Model.Level2) Implements Model.IFinanceDataService.GetAllLevel2
            ' Get-all for the second level, unfiltered.
            Return Service.GetAllLevel2()
        End Function

        Public Function SaveLevel2(Level As Model.Level2) As Integer Implements Model.IFinanceDataService.SaveLevel2
            ' Save for Level2, returning the service's Integer.
            Return Service.SaveLevel2(Level)
        End Function

        Public Function GetAllLevel3() As List(Of Model.Level3) Implements Model.IFinanceDataService.GetAllLevel3
            ' Get-all for the third level, unfiltered.
            Return Service.GetAllLevel3()
        End Function

        Public Function SaveLevel3(Level As Model.Level3) As Integer Implements Model.IFinanceDataService.SaveLevel3
            ' Save for Level3, returning the service's Integer.
            Return Service.SaveLevel3(Level)
        End Function

        Public Function GetAllLevel4() As List(Of Model.Level4) Implements Model.IFinanceDataService.GetAllLevel4
            ' Get-all for the fourth level, unfiltered.
            Return Service.GetAllLevel4()
        End Function

        Public Function SaveLevel4(Level As Model.Level4) As Integer Implements Model.IFinanceDataService.SaveLevel4
            ' Save for Level4, returning the service's Integer.
            Return Service.SaveLevel4(Level)
        End Function

        Public Function SaveLevelDescription(Description As Model.LevelDescription) As Integer Implements Model.IFinanceDataService.SaveLevelDescription
            ' Saves a LevelDescription. The read side is GetFirstLevelDescription, which takes the
            ' IsExpense flag.
            Return Service.SaveLevelDescription(Description)
        End Function

        Public Function GetRebateContract(ID As Integer) As Model.RebateContract Implements Model.IFinanceDataService.GetRebateContract
            ' Returns the single RebateContract, or Nothing as the service gives it.
            Return Service.GetRebateContract(ID)
        End Function

        Public Function GetRebateContracts(FormulaSupplierID As Integer?, StartDate As Date?, EndDate As Date?, IsForecastingModel As Boolean) As List(Of Model.RebateContract) Implements Model.IFinanceDataService.GetRebateContracts
            ' FormulaSupplierID, StartDate and EndDate are nullable and forwarded as Nothing when
            ' unset. IsForecastingModel is a plain Boolean and is always sent.
            Return Service.GetRebateContracts(FormulaSupplierID, StartDate, EndDate, IsForecastingModel)
        End Function

        Public Function SaveRebateContract(Contract As Model.RebateContract) As Model.RebateContract Implements Model.IFinanceDataService.SaveRebateContract
            ' Returns a RebateContract object from the service. The Contract argument is not
            ' updated by this method.
            Return Service.SaveRebateContract(Contract)
        End Function

        Public Function GetRebateInvoices() As List(Of Model.RebateInvoice) Implements Model.IFinanceDataService.GetRebateInvoices
            ' Returns every rebate invoice the service lists, with no filter.
            Return Service.GetRebateInvoices()
        End Function

        Public Function SaveStateAgencyInvoice(Invoice As Model.StateAgencyInvoice) As Integer Implements Model.IFinanceDataService.SaveStateAgencyInvoice
            ' Returns the service's Integer for the saved state agency invoice.
            Return Service.SaveStateAgencyInvoice(Invoice)
        End Function

        Public Function GetLastStateAgencyInvoice(IsEBT As Boolean) As Model.StateAgencyInvoice Implements Model.IFinanceDataService.GetLastStateAgencyInvoice
            ' IsEBT selects which invoice series the service looks in. The result may be Nothing
            ' if the service has none.
            Return Service.GetLastStateAgencyInvoice(IsEBT)
        End Function

        Public Function SaveStateAgencyInvoiceSetting(Setting As Model.StateAgencyInvoiceSetting) As Integer Implements Model.IFinanceDataService.SaveStateAgencyInvoiceSetting
            ' Forwards the setting object and returns the service's Integer.
            Return Service.SaveStateAgencyInvoiceSetting(Setting)
        End Function

        Public Function SaveYearEndClose(Closing As Model.YearEndClose) As Integer Implements Model.IFinanceDataService.SaveYearEndClose
            ' Saves the year-end close. IsFiscalYearClosed reports the closed state for a fiscal
            ' year and state agency.
            Return Service.SaveYearEndClose(Closing)
        End Function

        Public Function IsFiscalYearClosed(FiscalYearID As Integer, StateAgencyID As Integer) As Boolean Implements Model.IFinanceDataService.IsFiscalYearClosed
            ' Order is FiscalYearID then StateAgencyID, and the Boolean comes straight from the
            ' service.
            Return Service.IsFiscalYearClosed(FiscalYearID, StateAgencyID)
        End Function

        Public Function SaveMonthEndClose(Close As Model.MonthEndClose) As Integer Implements Model.IFinanceDataService.SaveMonthEndClose
            ' Saves a month-end close. GetLastClosedMonth and GetAllClosedMonths read these
            ' records back.
            Return Service.SaveMonthEndClose(Close)
        End Function

        Public Function ReadRebateInvoiceDetailFile(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements Model.IFinanceDataService.ReadRebateInvoiceDetailFile
            ' FileStream and ErrorDescription are ByRef, so the Service call receives the caller's
            ' own variables, and whatever it leaves in them is what the caller sees after the
            ' Boolean returns.
            Return Service.ReadRebateInvoiceDetailFile(FileName, FileStream, ErrorDescription)
        End Function

        Public Function GetCaseloadAlgorithmPlaceholderCounts(AlgorithmID As Integer) As List(Of Integer) Implements Model.IFinanceDataService.GetCaseloadAlgorithmPlaceholderCounts
            ' Returns a list of Integers computed for the algorithm. The wrapper does not inspect
            ' or validate them.
            Return Service.GetCaseloadAlgorithmPlaceholderCounts(AlgorithmID)
        End Function

        Public Function ExecuteCaseloadAlgorithm(AlgorithmID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As Decimal Implements Model.IFinanceDataService.ExecuteCaseloadAlgorithm
            ' LocalAgencyID and ClinicID are nullable and forwarded as Nothing when unset. The
            ' Decimal result is the service's computed value.
            Return Service.ExecuteCaseloadAlgorithm(AlgorithmID, FiscalYearID, LocalAgencyID, ClinicID)
        End Function

        Public Function GetForecastMonthlyProjections(ForecastModelID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.Projection) Implements Model.IFinanceDataService.GetForecastMonthlyProjections
            ' Returns monthly Projection rows for one model between the two dates, with no date
            ' checks here.
            Return Service.GetForecastMonthlyProjections(ForecastModelID, StartDate, EndDate)
        End Function

        Public Function GetForecastProjectedRebateAmount(ForecastModelID As Integer, ParticipationMonthID As Integer) As Decimal Implements Model.IFinanceDataService.GetForecastProjectedRebateAmount
            ' Returns a single Decimal for one model and one participation month.
            Return Service.GetForecastProjectedRebateAmount(ForecastModelID, ParticipationMonthID)
        End Function

        Public Function GetForecastFoodExpenditure(ForecastModelID As Integer, ParticipationMonthID As Integer) As Decimal Implements Model.IFinanceDataService.GetForecastFoodExpenditure
            ' Same two arguments as GetForecastProjectedRebateAmount, in the same order, but
            ' returns the food expenditure figure.
            Return Service.GetForecastFoodExpenditure(ForecastModelID, ParticipationMonthID)
        End Function

        Public Function GetEstimatedRebateInvoicePaymentDayOfMonth() As Integer Implements Model.IFinanceDataService.GetEstimatedRebateInvoicePaymentDayOfMonth
            ' Takes no arguments. The day number comes from the service unchanged.
            Return Service.GetEstimatedRebateInvoicePaymentDayOfMonth()
        End Function

        Public Function SaveStateAgencyInvoiceAdjustment(Adjustment As Model.StateAgencyInvoiceAdjustment) As Integer Implements Model.IFinanceDataService.SaveStateAgencyInvoiceAdjustment
            ' Returns the service's Integer for the saved invoice adjustment.
            Return Service.SaveStateAgencyInvoiceAdjustment(Adjustment)
        End Function

        Public Function GetStateAgencyInvoiceAdjustments(StateAgencyInvoiceID As Integer) As List(Of Model.StateAgencyInvoiceAdjustment) Implements Model.IFinanceDataService.GetStateAgencyInvoiceAdjustments
            ' Lists adjustments for one state agency invoice ID, returned as the service built
            ' them.
            Return Service.GetStateAgencyInvoiceAdjustments(StateAgencyInvoiceID)
        End Function

        Public Function GetNSACostForLocalAgencies(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As List(Of Tuple(Of Integer, Integer, Decimal)) Implements Model.IFinanceDataService.GetNSACostForLocalAgencies
            ' Five arguments in the order CurrentMonthToDate, FiscalYearID, ReportingMonth,
            ' ShowForAllMonths, LocalAgencyID. Each Tuple(Of Integer, Integer, Decimal) is
            ' returned unchanged.
            Return Service.GetNSACostForLocalAgencies(CurrentMonthToDate, FiscalYearID, ReportingMonth, ShowForAllMonths, LocalAgencyID)
        End Function

        Public Function GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As Tuple(Of Decimal, Decimal, Decimal) Implements Model.IFinanceDataService.GetNSACostByLocalAgencyReportingPeriod
            ' Takes the same five arguments in the same order as GetNSACostForLocalAgencies, but
            ' returns one Tuple(Of Decimal, Decimal, Decimal) instead of a list.
            Return Service.GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate, FiscalYearID, ReportingMonth, ShowForAllMonths, LocalAgencyID)
        End Function

        Public Function GetFundsExclude() As List(Of Model.Fund) Implements Model.IFinanceDataService.GetFundsExclude
            ' Returns a fund list separate from GetAllFunds. Which funds it leaves out is decided
            ' by the service.
            Return Service.GetFundsExclude()
        End Function

        Public Function DoMatchingStateFMAdminFundsExist(FederalAllocations As List(Of Model.GrantAllocation), StateAgencyID As Integer) As Boolean Implements Model.IFinanceDataService.DoMatchingStateFMAdminFundsExist
            ' The FederalAllocations list and StateAgencyID are forwarded as given, and the
            ' Boolean answer is the service's.
            Return Service.DoMatchingStateFMAdminFundsExist(FederalAllocations, StateAgencyID)
        End Function

        Public Function GetUnallocatedTransactionsByFiscalYear(CategoryID As Integer, FiscalYearID As Integer) As List(Of Model.StateAccountingUnallocatedTransaction) Implements Model.IFinanceDataService.GetUnallocatedTransactionsByFiscalYear
            ' Order is CategoryID then FiscalYearID. The list is returned without changes.
            Return Service.GetUnallocatedTransactionsByFiscalYear(CategoryID, FiscalYearID)
        End Function

        Public Function CalculateAGPForTypeIIConversion(FiscalYearID As Integer, StateAgencyID As Integer) As Decimal Implements Model.IFinanceDataService.CalculateAGPForTypeIIConversion
            ' Returns a Decimal computed by the service from FiscalYearID and StateAgencyID, in
            ' that order.
            Return Service.CalculateAGPForTypeIIConversion(FiscalYearID, StateAgencyID)
        End Function

        Public Function GetEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As Model.EBCICalculationResult Implements Model.IFinanceDataService.GetEBCICalculationResult
            ' Four arguments in the order StartDate, EndDate, StateAgencyID, ParticipationMonthID.
            ' The result object comes from the service.
            Return Service.GetEBCICalculationResult(StartDate, EndDate, StateAgencyID, ParticipationMonthID)
        End Function

        Public Function GetEBTEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As Model.EBCICalculationResult Implements Model.IFinanceDataService.GetEBTEBCICalculationResult
            ' Same signature and argument order as GetEBCICalculationResult. It calls a different
            ' service method but returns the same EBCICalculationResult type.
            Return Service.GetEBTEBCICalculationResult(StartDate, EndDate, StateAgencyID, ParticipationMonthID)
        End Function

        Public Function SaveFederalFinancialReportSF425(Report As Model.FederalFinancialReportSF425, Content As Byte(), IsAttachment As Boolean) As Integer Implements Model.IFinanceDataService.SaveFederalFinancialReportSF425
            ' Sends the report, its Byte() content and the IsAttachment flag in one call, and
            ' returns the service's Integer.
            Return Service.SaveFederalFinancialReportSF425(Report, Content, IsAttachment)
        End Function

        Public Function GetFNS798ReportsByFileName(FileName As String) As List(Of Model.FNS798Report) Implements Model.IFinanceDataService.GetFNS798ReportsByFileName
            ' Looks up FNS798 records by FileName, passed exactly as given, with no trimming or
            ' case change.
            Return Service.GetFNS798ReportsByFileName(FileName)
        End Function

        Public Function SearchRebateContractsForSubcategory(FoodSubcategoryID As Integer) As List(Of Model.RebateContractSubcatData) Implements Model.IFinanceDataService.SearchRebateContractsForSubcategory
            ' Returns contract data for one food subcategory, as listed by the service.
            Return Service.SearchRebateContractsForSubcategory(FoodSubcategoryID)
        End Function

        Public Function GetRebateInvoiceAdjustments(RebateInvoiceID As Integer) As List(Of Model.RebateInvoiceAdjustment) Implements Model.IFinanceDataService.GetRebateInvoiceAdjustments
            ' Lists adjustments for one rebate invoice ID, unchanged.
            Return Service.GetRebateInvoiceAdjustments(RebateInvoiceID)
        End Function

        Public Function SaveRebateInvoiceAdjustment(Adjustment As Model.RebateInvoiceAdjustment) As Integer Implements Model.IFinanceDataService.SaveRebateInvoiceAdjustment
            ' Returns the service's Integer for the saved rebate invoice adjustment.
            Return Service.SaveRebateInvoiceAdjustment(Adjustment)
        End Function

        Public Function SaveRebateInvoice(Invoice As Model.RebateInvoice) As Integer Implements Model.IFinanceDataService.SaveRebateInvoice
            ' Returns the service's Integer for the saved rebate invoice.
            Return Service.SaveRebateInvoice(Invoice)
        End Function

        Public Function GetRebateConfigurations() As List(Of Model.RebateConfiguration) Implements Model.IFinanceDataService.GetRebateConfigurations
            ' Returns every rebate configuration the service lists, with no arguments.
            Return Service.GetRebateConfigurations()
        End Function

        Public Function GetRebateInvoicePurchaseDetails(RebateInvoiceID As Integer) As List(Of Model.RebateInvoicePurchaseDetail) Implements Model.IFinanceDataService.GetRebateInvoicePurchaseDetails
            ' Reads the purchase details stored for an invoice.
            ' CalculateRebateInvoicePurchaseDetails below computes them instead of reading them.
            Return Service.GetRebateInvoicePurchaseDetails(RebateInvoiceID)
        End Function

        Public Function CalculateRebateInvoicePurchaseDetails(LastInvoiceDate As Date?, LastRedemptionDate As Date, FormulaSupplierID As Integer, IsEBT As Boolean, ContractId As String) As List(Of Model.RebateInvoicePurchaseDetail) Implements Model.IFinanceDataService.CalculateRebateInvoicePurchaseDetails
            ' LastInvoiceDate is nullable and may be sent as Nothing. LastRedemptionDate is always
            ' sent. ContractId is a String rather than an Integer and is forwarded as is.
            Return Service.CalculateRebateInvoicePurchaseDetails(LastInvoiceDate, LastRedemptionDate, FormulaSupplierID, IsEBT, ContractId)
        End Function

        Public Function ChangePrescriptionsForRebateContract(PriorEffectiveDate As Date, NewEffectiveDate As Date, FoodSubcategories As List(Of Tuple(Of Integer, Integer))) As Boolean Implements Model.IFinanceDataService.ChangePrescriptionsForRebateContract
            ' Each Tuple(Of Integer, Integer) in FoodSubcategories is passed through unchanged
            ' along with both dates, and the Boolean result comes from the service.
            Return Service.ChangePrescriptionsForRebateContract(PriorEffectiveDate, NewEffectiveDate, FoodSubcategories)
        End Function

    End Class

End Namespace
