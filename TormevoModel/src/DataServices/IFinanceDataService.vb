Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload and fund allocations, invoices and the FNS-798 reports.
    ''' </summary>
    <ServiceContract()>
    Public Interface IFinanceDataService

        ''' <summary>True when the agency already has a caseload trial allocation of that name.</summary>
        <OperationContract()>
        Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean

        ''' <summary>The content of the FNS-798 report file of the participation month; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte()

        ''' <summary>The local agencies' rows of the named caseload trial allocation of the fiscal year.</summary>
        <OperationContract()>
        Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialLocalAgency)

        ''' <summary>The clinics' rows of the named caseload trial allocation of the fiscal year.</summary>
        <OperationContract()>
        Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialClinic)

        <OperationContract()>
        Function GetStateAgencyInvoiceTransactions() As List(Of StateAgencyInvoice)


        ' Fiscal years
        <OperationContract()>
        Function GetFiscalYears() As List(Of FiscalYear)

        ''' <summary>Saves the fiscal year (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFiscalYear(FiscalYear As FiscalYear) As Integer

        ' Caseload allocations
        <OperationContract()>
        Function GetCaseloadStateAgencies(FiscalYearID As Integer) As List(Of CaseloadStateAgency)

        <OperationContract()>
        Function SaveCaseloadStateAgency(Caseload As CaseloadStateAgency) As Integer

        <OperationContract()>
        Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadTrialStateAgency)

        <OperationContract()>
        Function SaveCaseloadTrialStateAgency(Trial As CaseloadTrialStateAgency) As Integer

        ''' <summary>The trial allocations made for the state agency (its own and its local agencies').</summary>
        <OperationContract()>
        Function GetCaseloadTrialAllocations(StateAgencyID As Integer) As List(Of CaseloadTrialAllocation)

        <OperationContract()>
        Function GetLevelInfoByID(ID As Integer) As LevelInfo

        ''' <summary>The chart of accounts rows of the fiscal year.</summary>
        <OperationContract()>
        Function GetLevelInfos(FiscalYearID As Integer) As List(Of LevelInfo)

        ''' <summary>The chart of accounts rows of the state fiscal year that holds today.</summary>
        <OperationContract()>
        Function GetCurrentStateLevelInfos() As List(Of LevelInfo)

        ''' <summary>The state fiscal years ended before today that have chart of accounts rows, latest first.</summary>
        <OperationContract()>
        Function GetPreviousStateFiscalYearsWithLevelInfo() As List(Of FiscalYear)

        <OperationContract()>
        Function SaveLevelInfo(Info As LevelInfo) As Integer

        <OperationContract()>
        Function DeleteLevelInfo(ID As Integer) As Boolean

        ''' <summary>Puts ReplaceCodeID in place of ExistingCodeID at that level (1-4) on the year's expense and/or revenue rows; False when no row changed.</summary>
        <OperationContract()>
        Function ReplaceLevelCode(FiscalYearID As Integer, Level As Integer, ExistingCodeID As Integer, ReplaceCodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Boolean

        <OperationContract()>
        Function SaveStateAccountingTransaction(Transaction As StateAccountingTransaction) As Integer

        <OperationContract()>
        Function GetStateAccountingTransactionByID(ID As Integer) As StateAccountingTransaction

        <OperationContract()>
        Function GetStateAccountingTransactionsByAccountingString(AccountingString As String) As List(Of StateAccountingTransaction)

        ''' <summary>The agency's transactions of the fund dated in the period, each with its chart of accounts row.</summary>
        <OperationContract()>
        Function GetExpenditureDetails(AgencyID As Integer, IsLocalAgency As Boolean, FundID As Integer, StartDate As Date, EndDate As Date) As List(Of StateAccountingTransaction)

        <OperationContract()>
        Function SaveStateAccountingPreTransaction(PreTransaction As StateAccountingPreTransaction) As Integer

        <OperationContract()>
        Function DeleteStateAccountingPreTransaction(ID As Integer) As Boolean

        <OperationContract()>
        Function GetStateAccountingPreTransactionByID(ID As Integer) As StateAccountingPreTransaction

        ''' <summary>The pre-transactions whose start date is in the period.</summary>
        <OperationContract()>
        Function GetStateAccountingPreTransactionsInRange(StartDate As Date, EndDate As Date) As List(Of StateAccountingPreTransaction)

        ''' <summary>A row per local agency of the state agency (0: the saved rows of every agency) for the fiscal year, from the named trial allocation when one is given, with last year's caseload.</summary>
        <OperationContract()>
        Function GetCaseloadLocalAgencies(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadLocalAgency)

        ''' <summary>A row per clinic of the local agency (when LocalAgencyID > 0) or of the state agency for the fiscal year, from the named trial allocation when one is given, with last year's caseload.</summary>
        <OperationContract()>
        Function GetCaseloadClinics(StateAgencyID As Integer, LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic)

        ''' <summary>The caseload given to the clinics of the local agency's state agency outside that local agency.</summary>
        <OperationContract()>
        Function GetClinicCaseloadExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Decimal

        <OperationContract()>
        Sub SaveCaseloadLocalAgencies(Caseloads As List(Of CaseloadLocalAgency))

        ''' <summary>Keeps the clinics' caseloads; with UpdateLocalAgencyCaseload, each of their local agencies' caseload becomes the sum of its clinics'.</summary>
        <OperationContract()>
        Sub SaveCaseloadClinics(Caseloads As List(Of CaseloadClinic), UpdateLocalAgencyCaseload As Boolean)

        <OperationContract()>
        Sub SaveCaseloadTrialLocalAgencies(Caseloads As List(Of CaseloadTrialLocalAgency))

        ''' <summary>Keeps the trial rows; with UpdateLocalAgencyCaseload, each of their local agencies' trial caseload becomes the sum of its clinics'.</summary>
        <OperationContract()>
        Sub SaveCaseloadTrialClinics(Caseloads As List(Of CaseloadTrialClinic), UpdateLocalAgencyCaseload As Boolean)

        ' Food-benefit and M-O operations
        <OperationContract()>
        Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As MonthEndClose

        <OperationContract()>
        Function GetFoodBenefitDetails(Month As ParticipationMonth, StateAgencyID As Integer) As List(Of List(Of CatHelper))

        <OperationContract()>
        Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose

        <OperationContract()>
        Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose)

        <OperationContract()>
        Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer)

        <OperationContract()>
        Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As List(Of MedicaidBillingDetail)

        <OperationContract()>
        Function GetRecordCount(Filter As MedicaidBillingDetailFilter) As Integer

        <OperationContract()>
        Function GetPreviews(PageSize As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As Dictionary(Of Integer, String)

        <OperationContract()>
        Function SaveStatuses(UpdatedDetails As Dictionary(Of Integer, Lookup.MedicaidBillingDetailStatus.Status)) As Integer

        <OperationContract()>
        Function GetFileDates() As Dictionary(Of Integer, Date)

        <OperationContract()>
        Function GetByID(ID As Integer) As MedicaidBillingFile

        <OperationContract()>
        Function GetFiltered(Filter As MedicaidBillingFileFilter) As List(Of MedicaidBillingFile)

        ''' <summary>The state agency's monthly WIC category totals of the months that start within the range.</summary>
        <OperationContract()>
        Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of MonthlyTotalWICCategory)

        ' Funds and grants
        <OperationContract()>
        Function GetAllFunds() As List(Of Fund)

        ''' <summary>The fund of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFundByID(ID As Integer) As Fund

        ''' <summary>The fund the chart-of-accounts line books to; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFundByLevelInfoID(LevelInfoID As Integer) As Fund

        ''' <summary>The fund the chart of accounts books the category to in the fiscal year (given, or the one AsOf falls in); 0 when none does.</summary>
        <OperationContract()>
        Function GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer, FiscalYearID As Integer?, AsOf As Date?) As Integer

        ''' <summary>Every fund the chart of accounts books the category to.</summary>
        <OperationContract()>
        Function GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer) As List(Of Integer)

        ''' <summary>(grant title, amount) of what each of the state agency's grants put into the fund for the fiscal year.</summary>
        <OperationContract()>
        Function GetFundBreakdownByFiscalYear(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Tuple(Of String, Decimal))

        ''' <summary>What the state agency's grants put into the fund for the fiscal year, in all.</summary>
        <OperationContract()>
        Function GetFundAmountByFiscalYear(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal

        ''' <summary>Saves the grant with its allocations, award documents and letters of credit; returns its ID.</summary>
        <OperationContract()>
        Function SaveGrant(Grant As Grant) As Integer

        ''' <summary>The grants of the type (0 for every type) running in the year, deleted ones left out.</summary>
        <OperationContract()>
        Function GetAllGrants(GrantTypeID As Integer, GrantYear As Integer) As List(Of Grant)

        ''' <summary>Removes a grant that was saved with IsDeleted set.</summary>
        <OperationContract()>
        Sub FinishSoftDeletionOfGrant(GrantID As Integer)

        ' FNS-798 reports
        ''' <summary>The reports made or imported for the participation month.</summary>
        <OperationContract()>
        Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of FNS798Report)

        ''' <summary>Saves the report record, and the file content under its month and file name; returns its ID.</summary>
        <OperationContract()>
        Function SaveFNS798Report(Report As FNS798Report, Content As Byte()) As Integer

        ' Forecast components
        <OperationContract()>
        Function GetAllFoodCostInflationForecastComponents() As List(Of ForecastComponentFoodCostInflation)

        ''' <summary>Saves the component with its ForecastComponent and category rates; returns it as saved.</summary>
        <OperationContract()>
        Function SaveForecastComponentFoodCostInflation(Component As ForecastComponentFoodCostInflation) As ForecastComponentFoodCostInflation

        ''' <summary>Deletes the component, its category rates and its ForecastComponent; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentFoodCostInflation(ID As Integer) As Boolean

        ''' <summary>Deletes the category rate; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentFoodCategoryInflation(ID As Integer) As Boolean

        <OperationContract()>
        Function GetAllRebateContractChangeForecastComponents() As List(Of ForecastComponentRebateContractChange)

        ''' <summary>Saves the component with its ForecastComponent; returns it as saved.</summary>
        <OperationContract()>
        Function SaveForecastComponentRebateContractChange(Component As ForecastComponentRebateContractChange) As ForecastComponentRebateContractChange

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentRebateContractChange(ID As Integer) As Boolean

        <OperationContract()>
        Function GetAllWaitListForecastComponents() As List(Of ForecastComponentWaitList)

        ''' <summary>Saves the wait list component with its ForecastComponent; returns it as saved.</summary>
        <OperationContract()>
        Function SaveForecastComponentWaitList(Component As ForecastComponentWaitList) As ForecastComponentWaitList

        ''' <summary>Deletes the component; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentWaitList(ID As Integer) As Boolean

        ''' <summary>Saves the basket with its ForecastComponent; returns it as saved.</summary>
        <OperationContract()>
        Function SaveForecastComponentFoodBasket(Component As ForecastComponentFoodBasket) As ForecastComponentFoodBasket

        ''' <summary>The food packages of the basket (0: the default packages).</summary>
        <OperationContract()>
        Function GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID As Integer) As List(Of ForecastComponentFoodPrescription)

        ''' <summary>Saves the food packages.</summary>
        <OperationContract()>
        Sub SaveForecastComponentFoodPrescriptions(Prescriptions As List(Of ForecastComponentFoodPrescription))

        ' Fund year-end closings, conversions and allocations
        ''' <summary>The closed (or reopened) fiscal years of the fund, or of every fund when FundID is Nothing.</summary>
        <OperationContract()>
        Function GetFundYearsEndClose(FundID As Integer?) As List(Of FundYearEndClose)

        ''' <summary>Saves the closing (or reopening); returns its ID.</summary>
        <OperationContract()>
        Function SaveFundYearEndClose(Closing As FundYearEndClose) As Integer

        ''' <summary>The conversion of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFundConversionByID(ID As Integer) As FundConversion

        ''' <summary>The state agency's conversions of the fiscal year.</summary>
        <OperationContract()>
        Function GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID As Integer, StateAgencyID As Integer) As List(Of FundConversion)

        ''' <summary>Saves the conversion; returns its ID.</summary>
        <OperationContract()>
        Function SaveFundConversion(Conversion As FundConversion) As Integer

        ''' <summary>Saves the allocation with its local agency and clinic amounts; a new one becomes the next version of the fund's allocation for the fiscal year. Returns its ID.</summary>
        <OperationContract()>
        Function SaveFundAllocation(Allocation As FundAllocation) As Integer

        ''' <summary>The versions of the fund's allocation for the fiscal year, with when each was made.</summary>
        <OperationContract()>
        Function GetFundAllocationVersions(FundID As Integer, FiscalYearID As Integer) As Dictionary(Of Integer, Date)

        ''' <summary>The latest version of the fund's allocation for the fiscal year; with LocalAgencyID, only the clinic amounts of that agency's clinics. Nothing when there is none.</summary>
        <OperationContract()>
        Function GetLatestFundAllocation(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?) As FundAllocation

        ' Forecast models
        ''' <summary>The state agency's forecast models.</summary>
        <OperationContract()>
        Function GetAllForecastModels(StateAgencyID As Integer) As List(Of ForecastModel)

        ' Fund allocation search
        ''' <summary>
        ''' The rows of that version of the fund's allocation for the fiscal year: a row per local agency (with
        ''' StateAgencyID only those of that state agency), or with LocalAgencyID a row per clinic of that agency.
        ''' </summary>
        <OperationContract()>
        Function GetFundAllocationDetails(FundID As Integer, FiscalYearID As Integer, Version As Integer, LocalAgencyID As Integer?, StateAgencyID As Integer?) As List(Of FundAllocationDetailSearchResult)

        ' Participation and cost forecast components
        <OperationContract()>
        Function GetAllForecastComponentParticipationTrendByMonths() As List(Of ForecastComponentParticipationTrendByMonth)

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentParticipationTrendByMonth(ID As Integer) As Boolean

        <OperationContract()>
        Function GetAllForecastComponentSeasonalityFoodCosts() As List(Of ForecastComponentSeasonalityFoodCost)

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentSeasonalityFoodCost(ID As Integer) As Boolean

        <OperationContract()>
        Function GetAllForecastComponentExternalFactors() As List(Of ForecastComponentExternalFactor)

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        <OperationContract()>
        Function DeleteForecastComponentExternalFactor(ID As Integer) As Boolean

        <OperationContract()>
        Function GetAllForecastComponentParticipationGrowths() As List(Of ForecastComponentParticipationGrowth)
        ''' <summary>The first chart-of-accounts level headings kept for expense (True) or revenue (False) codes.</summary>
        <OperationContract()>
        Function GetFirstLevelDescription(IsExpense As Boolean) As LevelDescription

        ''' <summary>The algorithm of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetAlgorithm(ID As Integer) As Algorithm

        ''' <summary>The algorithms of the domain, with its built-in (custom) calculations when IncludeCustom.</summary>
        <OperationContract()>
        Function GetAlgorithmsByAlgorithmDomainID(DomainID As Integer, IncludeCustom As Boolean) As List(Of Algorithm)

        ''' <summary>Stores the algorithm; returns its ID.</summary>
        <OperationContract()>
        Function SaveAlgorithm(Algorithm As Algorithm) As Integer

        <OperationContract()>
        Sub DeleteAlgorithm(ID As Integer)

        ''' <summary>The year-end conversions (back spends or forward spends) recorded for the fiscal year, in the order saved.</summary>
        <OperationContract()>
        Function GetStateAccountingYearEndConversions(FiscalYearID As Integer, IsBackSpend As Boolean) As List(Of StateAccountingYearEndConversion)

        ''' <summary>Stores the year-end conversion; returns its ID.</summary>
        <OperationContract()>
        Function SaveStateAccountingYearEndConversion(Conversion As StateAccountingYearEndConversion) As Integer

        ''' <summary>Every level 1 chart-of-accounts code.</summary>
        <OperationContract()>
        Function GetAllLevel1() As List(Of Level1)

        ''' <summary>Stores the level 1 code; returns its ID.</summary>
        <OperationContract()>
        Function SaveLevel1(Level As Level1) As Integer

        ''' <summary>Every level 2 chart-of-accounts code.</summary>
        <OperationContract()>
        Function GetAllLevel2() As List(Of Level2)

        ''' <summary>Stores the level 2 code; returns its ID.</summary>
        <OperationContract()>
        Function SaveLevel2(Level As Level2) As Integer

        ''' <summary>Every level 3 chart-of-accounts code.</summary>
        <OperationContract()>
        Function GetAllLevel3() As List(Of Level3)

        ''' <summary>Stores the level 3 code; returns its ID.</summary>
        <OperationContract()>
        Function SaveLevel3(Level As Level3) As Integer

        ''' <summary>Every level 4 chart-of-accounts code.</summary>
        <OperationContract()>
        Function GetAllLevel4() As List(Of Level4)

        ''' <summary>Stores the level 4 code; returns its ID.</summary>
        <OperationContract()>
        Function SaveLevel4(Level As Level4) As Integer

        ''' <summary>Stores the level headings; returns their ID.</summary>
        <OperationContract()>
        Function SaveLevelDescription(Description As LevelDescription) As Integer

        ''' <summary>The rebate contract of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetRebateContract(ID As Integer) As RebateContract

        ''' <summary>The contracts of the supplier (any when Nothing) that run on some day between StartDate and EndDate (open when Nothing), forecast ones or the others.</summary>
        <OperationContract()>
        Function GetRebateContracts(FormulaSupplierID As Integer?, StartDate As Date?, EndDate As Date?, IsForecastingModel As Boolean) As List(Of RebateContract)

        ''' <summary>Stores the contract (new when its ID is 0) and returns it as stored.</summary>
        <OperationContract()>
        Function SaveRebateContract(Contract As RebateContract) As RebateContract

        ''' <summary>Every rebate invoice, with its pre-transaction.</summary>
        <OperationContract()>
        Function GetRebateInvoices() As List(Of RebateInvoice)

        ''' <summary>Stores the state agency invoice; returns its ID.</summary>
        <OperationContract()>
        Function SaveStateAgencyInvoice(Invoice As StateAgencyInvoice) As Integer

        ''' <summary>The EBT (or the non-EBT) invoice with the latest redemption date; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetLastStateAgencyInvoice(IsEBT As Boolean) As StateAgencyInvoice

        ''' <summary>Stores the fees an invoice was calculated with; returns the ID.</summary>
        <OperationContract()>
        Function SaveStateAgencyInvoiceSetting(Setting As StateAgencyInvoiceSetting) As Integer

        ''' <summary>Saves the closing of a state agency's fiscal year; returns its ID.</summary>
        <OperationContract()>
        Function SaveYearEndClose(Closing As YearEndClose) As Integer

        ''' <summary>True when the state agency has a closing of the fiscal year.</summary>
        <OperationContract()>
        Function IsFiscalYearClosed(FiscalYearID As Integer, StateAgencyID As Integer) As Boolean

        ''' <summary>Stores the month-end close record (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveMonthEndClose(Close As MonthEndClose) As Integer

        ''' <summary>Reads the rebate invoice detail file of that name; False with the reason when it can't be read.</summary>
        <OperationContract()>
        Function ReadRebateInvoiceDetailFile(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean

        ''' <summary>How many local agency placeholders (first) and clinic placeholders (second) the algorithm formula holds.</summary>
        <OperationContract()>
        Function GetCaseloadAlgorithmPlaceholderCounts(AlgorithmID As Integer) As List(Of Integer)

        ''' <summary>The algorithm formula's value for the fiscal year at the local agency or the clinic.</summary>
        <OperationContract()>
        Function ExecuteCaseloadAlgorithm(AlgorithmID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As Decimal

        ''' <summary>The forecast model's current and projected figures for each participation month from StartDate to EndDate.</summary>
        <OperationContract()>
        Function GetForecastMonthlyProjections(ForecastModelID As Integer, StartDate As Date, EndDate As Date) As List(Of Projection)

        ''' <summary>The rebate amount the forecast model projects for the participation month.</summary>
        <OperationContract()>
        Function GetForecastProjectedRebateAmount(ForecastModelID As Integer, ParticipationMonthID As Integer) As Decimal

        ''' <summary>The food expenditure the forecast model projects for the participation month.</summary>
        <OperationContract()>
        Function GetForecastFoodExpenditure(ForecastModelID As Integer, ParticipationMonthID As Integer) As Decimal

        ''' <summary>The day of the month on which a rebate invoice's payment is expected to arrive.</summary>
        <OperationContract()>
        Function GetEstimatedRebateInvoicePaymentDayOfMonth() As Integer

        ''' <summary>Stores the state agency invoice adjustment (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveStateAgencyInvoiceAdjustment(Adjustment As StateAgencyInvoiceAdjustment) As Integer

        ''' <summary>The adjustments made to the state agency invoice.</summary>
        <OperationContract()>
        Function GetStateAgencyInvoiceAdjustments(StateAgencyInvoiceID As Integer) As List(Of StateAgencyInvoiceAdjustment)

        ''' <summary>The NSA cost of each local agency for the period: (local agency ID, month key, cost).</summary>
        <OperationContract()>
        Function GetNSACostForLocalAgencies(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As List(Of Tuple(Of Integer, Integer, Decimal))

        ''' <summary>For the period: the local agency's NSA cost per participant, the state agency's, and the local agency's total NSA cost.</summary>
        <OperationContract()>
        Function GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As Tuple(Of Decimal, Decimal, Decimal)

        ''' <summary>The funds closed on the year-end closing of other funds (those the main year-end closing leaves out).</summary>
        <OperationContract()>
        Function GetFundsExclude() As List(Of Fund)

        ''' <summary>True when the state funds match the federal Farmers Market admin allocations at least by the configured minimum state matching percent, fiscal year by fiscal year.</summary>
        <OperationContract()>
        Function DoMatchingStateFMAdminFundsExist(FederalAllocations As List(Of GrantAllocation), StateAgencyID As Integer) As Boolean

        ''' <summary>The transactions of the pre-transaction category in the fiscal year that are not allocated yet.</summary>
        <OperationContract()>
        Function GetUnallocatedTransactionsByFiscalYear(CategoryID As Integer, FiscalYearID As Integer) As List(Of StateAccountingUnallocatedTransaction)

        ''' <summary>The average grant per participant (AGP) a type II fund conversion of the state agency works with for the fiscal year.</summary>
        <OperationContract()>
        Function CalculateAGPForTypeIIConversion(FiscalYearID As Integer, StateAgencyID As Integer) As Decimal

        ''' <summary>The invoice figures of the state agency's food instruments paid from StartDate to EndDate: paid cost, count, rebates invoiced (paper) and the paid cost by participation month.</summary>
        <OperationContract()>
        Function GetEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As EBCICalculationResult

        ''' <summary>The invoice figures of the state agency's EBT purchases paid from StartDate to EndDate: paid cost, households, cards, EBT rebates invoiced and the paid cost by participation month.</summary>
        <OperationContract()>
        Function GetEBTEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As EBCICalculationResult

        ''' <summary>Saves the SF-425 report record with the content of its file (its SF-425A attachment's when IsAttachment); returns its ID.</summary>
        <OperationContract()>
        Function SaveFederalFinancialReportSF425(Report As FederalFinancialReportSF425, Content As Byte(), IsAttachment As Boolean) As Integer

        ''' <summary>The saved FNS-798 reports whose file has that name (in any case).</summary>
        <OperationContract()>
        Function GetFNS798ReportsByFileName(FileName As String) As List(Of FNS798Report)

        ''' <summary>The rebate contracts with a detail for that food subcategory, each with its contract number and period.</summary>
        <OperationContract()>
        Function SearchRebateContractsForSubcategory(FoodSubcategoryID As Integer) As List(Of RebateContractSubcatData)

        ''' <summary>The adjustments of that rebate invoice.</summary>
        <OperationContract()>
        Function GetRebateInvoiceAdjustments(RebateInvoiceID As Integer) As List(Of RebateInvoiceAdjustment)

        ''' <summary>Stores a rebate invoice adjustment (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveRebateInvoiceAdjustment(Adjustment As RebateInvoiceAdjustment) As Integer

        ''' <summary>Stores a rebate invoice (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveRebateInvoice(Invoice As RebateInvoice) As Integer

        ''' <summary>Which report prints each formula supplier's rebate invoices.</summary>
        <OperationContract()>
        Function GetRebateConfigurations() As List(Of RebateConfiguration)

        ''' <summary>The purchase details stored with that rebate invoice.</summary>
        <OperationContract()>
        Function GetRebateInvoicePurchaseDetails(RebateInvoiceID As Integer) As List(Of RebateInvoicePurchaseDetail)

        ''' <summary>For each detail of the supplier's rebate contract (by contract number), the cans of its food subcategory (or UPC, when it names one) redeemed after LastInvoiceDate up to LastRedemptionDate, from EBT redemptions when IsEBT and from paid food instruments otherwise, with the contract's rebate per can.</summary>
        <OperationContract()>
        Function CalculateRebateInvoicePurchaseDetails(LastInvoiceDate As Date?, LastRedemptionDate As Date, FormulaSupplierID As Integer, IsEBT As Boolean, ContractId As String) As List(Of RebateInvoicePurchaseDetail)

        ''' <summary>In every food prescription made on or after PriorEffectiveDate, each detail of a prior food subcategory of the pairs (prior, new) gets the new subcategory (the change counting from NewEffectiveDate); True once stored.</summary>
        <OperationContract()>
        Function ChangePrescriptionsForRebateContract(PriorEffectiveDate As Date, NewEffectiveDate As Date, FoodSubcategories As List(Of Tuple(Of Integer, Integer))) As Boolean

    End Interface

End Namespace
