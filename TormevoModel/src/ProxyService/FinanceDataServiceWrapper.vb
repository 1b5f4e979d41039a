Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the finance data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FinanceDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFinanceDataService)
        Implements Model.IFinanceDataService

        Public Sub New()
            MyBase.New("FinanceService")
        End Sub

        Public Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean Implements Model.IFinanceDataService.IsDuplicateCaseloadTrialAllocationName
            Return Service.IsDuplicateCaseloadTrialAllocationName(StateAgencyID, AllocationName, IsStateAgency, AgencyID)
        End Function

        Public Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte() Implements Model.IFinanceDataService.GetFNS798Report
            Return Service.GetFNS798Report(ParticipationMonthID, FileName)
        End Function

        Public Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of Model.CaseloadTrialLocalAgency) Implements Model.IFinanceDataService.GetCaseloadTrialLocalAgency
            Return Service.GetCaseloadTrialLocalAgency(FiscalYearID, AllocationName)
        End Function

        Public Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of Model.CaseloadTrialClinic) Implements Model.IFinanceDataService.GetCaseloadTrialClinic
            Return Service.GetCaseloadTrialClinic(FiscalYearID, AllocationName)
        End Function

        Public Function GetStateAgencyInvoiceTransactions() As List(Of Model.StateAgencyInvoice) Implements Model.IFinanceDataService.GetStateAgencyInvoiceTransactions
            Return Service.GetStateAgencyInvoiceTransactions()
        End Function

        ' b2: fiscal years
        Public Function GetFiscalYears() As List(Of Model.FiscalYear) Implements Model.IFinanceDataService.GetFiscalYears
            Return Service.GetFiscalYears()
        End Function

        Public Function SaveFiscalYear(FiscalYear As Model.FiscalYear) As Integer Implements Model.IFinanceDataService.SaveFiscalYear
            Return Service.SaveFiscalYear(FiscalYear)
        End Function

        ' b2: caseload allocations
        Public Function GetCaseloadStateAgencies(FiscalYearID As Integer) As List(Of Model.CaseloadStateAgency) Implements Model.IFinanceDataService.GetCaseloadStateAgencies
            Return Service.GetCaseloadStateAgencies(FiscalYearID)
        End Function

        Public Function SaveCaseloadStateAgency(Caseload As Model.CaseloadStateAgency) As Integer Implements Model.IFinanceDataService.SaveCaseloadStateAgency
            Return Service.SaveCaseloadStateAgency(Caseload)
        End Function

        Public Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadTrialStateAgency) Implements Model.IFinanceDataService.GetCaseloadTrialStateAgencies
            Return Service.GetCaseloadTrialStateAgencies(FiscalYearID, TrialAllocationName)
        End Function

        Public Function SaveCaseloadTrialStateAgency(Trial As Model.CaseloadTrialStateAgency) As Integer Implements Model.IFinanceDataService.SaveCaseloadTrialStateAgency
            Return Service.SaveCaseloadTrialStateAgency(Trial)
        End Function

        Public Function GetCaseloadTrialAllocations(StateAgencyID As Integer) As List(Of Model.CaseloadTrialAllocation) Implements Model.IFinanceDataService.GetCaseloadTrialAllocations
            Return Service.GetCaseloadTrialAllocations(StateAgencyID)
        End Function

        ' --- b8 ---
        Public Function GetLevelInfoByID(ID As Integer) As Model.LevelInfo Implements Model.IFinanceDataService.GetLevelInfoByID
            Return Service.GetLevelInfoByID(ID)
        End Function

        Public Function GetLevelInfos(FiscalYearID As Integer) As List(Of Model.LevelInfo) Implements Model.IFinanceDataService.GetLevelInfos
            Return Service.GetLevelInfos(FiscalYearID)
        End Function

        Public Function GetCurrentStateLevelInfos() As List(Of Model.LevelInfo) Implements Model.IFinanceDataService.GetCurrentStateLevelInfos
            Return Service.GetCurrentStateLevelInfos()
        End Function

        Public Function GetPreviousStateFiscalYearsWithLevelInfo() As List(Of Model.FiscalYear) Implements Model.IFinanceDataService.GetPreviousStateFiscalYearsWithLevelInfo
            Return Service.GetPreviousStateFiscalYearsWithLevelInfo()
        End Function

        Public Function SaveLevelInfo(Info As Model.LevelInfo) As Integer Implements Model.IFinanceDataService.SaveLevelInfo
            Return Service.SaveLevelInfo(Info)
        End Function

        Public Function DeleteLevelInfo(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteLevelInfo
            Return Service.DeleteLevelInfo(ID)
        End Function

        Public Function ReplaceLevelCode(FiscalYearID As Integer, Level As Integer, ExistingCodeID As Integer, ReplaceCodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Boolean Implements Model.IFinanceDataService.ReplaceLevelCode
            Return Service.ReplaceLevelCode(FiscalYearID, Level, ExistingCodeID, ReplaceCodeID, IsExpense, IsRevenue)
        End Function

        Public Function SaveStateAccountingTransaction(Transaction As Model.StateAccountingTransaction) As Integer Implements Model.IFinanceDataService.SaveStateAccountingTransaction
            Return Service.SaveStateAccountingTransaction(Transaction)
        End Function

        Public Function GetStateAccountingTransactionByID(ID As Integer) As Model.StateAccountingTransaction Implements Model.IFinanceDataService.GetStateAccountingTransactionByID
            Return Service.GetStateAccountingTransactionByID(ID)
        End Function

        Public Function GetStateAccountingTransactionsByAccountingString(AccountingString As String) As List(Of Model.StateAccountingTransaction) Implements Model.IFinanceDataService.GetStateAccountingTransactionsByAccountingString
            Return Service.GetStateAccountingTransactionsByAccountingString(AccountingString)
        End Function

        Public Function GetExpenditureDetails(AgencyID As Integer, IsLocalAgency As Boolean, FundID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.StateAccountingTransaction) Implements Model.IFinanceDataService.GetExpenditureDetails
            Return Service.GetExpenditureDetails(AgencyID, IsLocalAgency, FundID, StartDate, EndDate)
        End Function

        Public Function SaveStateAccountingPreTransaction(PreTransaction As Model.StateAccountingPreTransaction) As Integer Implements Model.IFinanceDataService.SaveStateAccountingPreTransaction
            Return Service.SaveStateAccountingPreTransaction(PreTransaction)
        End Function

        Public Function DeleteStateAccountingPreTransaction(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteStateAccountingPreTransaction
            Return Service.DeleteStateAccountingPreTransaction(ID)
        End Function

        Public Function GetStateAccountingPreTransactionByID(ID As Integer) As Model.StateAccountingPreTransaction Implements Model.IFinanceDataService.GetStateAccountingPreTransactionByID
            Return Service.GetStateAccountingPreTransactionByID(ID)
        End Function

        Public Function GetStateAccountingPreTransactionsInRange(StartDate As Date, EndDate As Date) As List(Of Model.StateAccountingPreTransaction) Implements Model.IFinanceDataService.GetStateAccountingPreTransactionsInRange
            Return Service.GetStateAccountingPreTransactionsInRange(StartDate, EndDate)
        End Function

        Public Function GetCaseloadLocalAgencies(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadLocalAgency) Implements Model.IFinanceDataService.GetCaseloadLocalAgencies
            Return Service.GetCaseloadLocalAgencies(StateAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Function GetCaseloadClinics(StateAgencyID As Integer, LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadClinic) Implements Model.IFinanceDataService.GetCaseloadClinics
            Return Service.GetCaseloadClinics(StateAgencyID, LocalAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Function GetClinicCaseloadExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Decimal Implements Model.IFinanceDataService.GetClinicCaseloadExcludingLocalAgency
            Return Service.GetClinicCaseloadExcludingLocalAgency(LocalAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Sub SaveCaseloadLocalAgencies(Caseloads As List(Of Model.CaseloadLocalAgency)) Implements Model.IFinanceDataService.SaveCaseloadLocalAgencies
            Service.SaveCaseloadLocalAgencies(Caseloads)
        End Sub

        Public Sub SaveCaseloadClinics(Caseloads As List(Of Model.CaseloadClinic), UpdateLocalAgencyCaseload As Boolean) Implements Model.IFinanceDataService.SaveCaseloadClinics
            Service.SaveCaseloadClinics(Caseloads, UpdateLocalAgencyCaseload)
        End Sub

        Public Sub SaveCaseloadTrialLocalAgencies(Caseloads As List(Of Model.CaseloadTrialLocalAgency)) Implements Model.IFinanceDataService.SaveCaseloadTrialLocalAgencies
            Service.SaveCaseloadTrialLocalAgencies(Caseloads)
        End Sub

        Public Sub SaveCaseloadTrialClinics(Caseloads As List(Of Model.CaseloadTrialClinic), UpdateLocalAgencyCaseload As Boolean) Implements Model.IFinanceDataService.SaveCaseloadTrialClinics
            Service.SaveCaseloadTrialClinics(Caseloads, UpdateLocalAgencyCaseload)
        End Sub

        ' --- end b8 ---
        ' b6: food-benefit and M-O operations
        Public Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Object Implements Model.IFinanceDataService.GetMonthEndCloseByParticipationMonth
            Return Service.GetMonthEndCloseByParticipationMonth(ID, StateAgencyID)
        End Function

        Public Function GetFoodBenefitDetails(EnrollmentOrExtensions As Object, Lostorbconvert As Object, PurchaseCategoryList As Object, Month As Object, StateAgencyID As Integer) As List(Of Model.MonthEndClose) Implements Model.IFinanceDataService.GetFoodBenefitDetails
            Return Service.GetFoodBenefitDetails(EnrollmentOrExtensions, Lostorbconvert, PurchaseCategoryList, Month, StateAgencyID)
        End Function

        Public Function GetLastClosedMonth(GetStateAgencyID As Integer) As Model.MonthEndClose Implements Model.IFinanceDataService.GetLastClosedMonth
            Return Service.GetLastClosedMonth(GetStateAgencyID)
        End Function

        Public Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of Model.MonthEndClose) Implements Model.IFinanceDataService.GetAllClosedMonths
            Return Service.GetAllClosedMonths(GetStateAgencyID)
        End Function

        Public Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer) Implements Model.IFinanceDataService.GetClosedParticipationMonthIDs
            Return Service.GetClosedParticipationMonthIDs(StateAgencyID)
        End Function

        Public Function GetPage(StartRecord As Object, RecordCount As Object, SortFields As Object, Filter As Object) As Object Implements Model.IFinanceDataService.GetPage
            Return Service.GetPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Function GetRecordCount(Filter As Object) As Object Implements Model.IFinanceDataService.GetRecordCount
            Return Service.GetRecordCount(Filter)
        End Function

        Public Function GetPreviews(PageSize As Object, RecordCount As Object, SortFields As Object, Filter As Object) As List(Of Model.MedicaidBillingDetail) Implements Model.IFinanceDataService.GetPreviews
            Return Service.GetPreviews(PageSize, RecordCount, SortFields, Filter)
        End Function

        Public Function SaveStatuses(UpdatedDetails As Object) As Integer Implements Model.IFinanceDataService.SaveStatuses
            Return Service.SaveStatuses(UpdatedDetails)
        End Function

        Public Function GetFileDates() As List(Of Model.MedicaidBillingFile) Implements Model.IFinanceDataService.GetFileDates
            Return Service.GetFileDates()
        End Function

        Public Function GetByID(ID As Integer) As Model.MedicaidBillingFile Implements Model.IFinanceDataService.GetByID
            Return Service.GetByID(ID)
        End Function

        Public Function GetFiltered(Filter As Object) As Object Implements Model.IFinanceDataService.GetFiltered
            Return Service.GetFiltered(Filter)
        End Function

        Public Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.MonthlyTotalWICCategory) Implements Model.IFinanceDataService.GetMonthlyTotalWICCategoriesInRange
            Return Service.GetMonthlyTotalWICCategoriesInRange(StateAgencyID, StartDate, EndDate)
        End Function

    End Class

End Namespace
