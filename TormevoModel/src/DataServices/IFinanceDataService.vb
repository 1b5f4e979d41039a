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


        ' b2: fiscal years
        <OperationContract()>
        Function GetFiscalYears() As List(Of FiscalYear)

        ''' <summary>Saves the fiscal year (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFiscalYear(FiscalYear As FiscalYear) As Integer

        ' b2: caseload allocations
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

        ' --- b8 ---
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

        ' --- end b8 ---
        ' b6: food-benefit and M-O operations
        <OperationContract()>
        Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Object

        <OperationContract()>
        Function GetFoodBenefitDetails(EnrollmentOrExtensions As Object, Lostorbconvert As Object, PurchaseCategoryList As Object, Month As Object, StateAgencyID As Integer) As List(Of MonthEndClose)

        <OperationContract()>
        Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose

        <OperationContract()>
        Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose)

        <OperationContract()>
        Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer)

        <OperationContract()>
        Function GetPage(StartRecord As Object, RecordCount As Object, SortFields As Object, Filter As Object) As Object

        <OperationContract()>
        Function GetRecordCount(Filter As Object) As Object

        <OperationContract()>
        Function GetPreviews(PageSize As Object, RecordCount As Object, SortFields As Object, Filter As Object) As List(Of MedicaidBillingDetail)

        <OperationContract()>
        Function SaveStatuses(UpdatedDetails As Object) As Integer

        <OperationContract()>
        Function GetFileDates() As List(Of MedicaidBillingFile)

        <OperationContract()>
        Function GetByID(ID As Integer) As MedicaidBillingFile

        <OperationContract()>
        Function GetFiltered(Filter As Object) As Object

        ''' <summary>The state agency's monthly WIC category totals of the months that start within the range.</summary>
        <OperationContract()>
        Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of MonthlyTotalWICCategory)

    End Interface

End Namespace
