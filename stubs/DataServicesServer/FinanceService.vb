''' <summary>
''' Stand-in for the finance service: caseload trial allocation names and rows, state agency invoices
''' and FNS-798 report files kept in the store.
''' </summary>
Public Class FinanceService
    Implements IFinanceDataService

    Public Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean Implements IFinanceDataService.IsDuplicateCaseloadTrialAllocationName
        Dim names As List(Of String) = Nothing
        Return CaseloadTrialAllocationNames.TryGetValue(Tuple.Create(StateAgencyID, IsStateAgency, AgencyID), names) AndAlso
               names.Any(Function(n) String.Equals(n.Trim(), AllocationName.Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte() Implements IFinanceDataService.GetFNS798Report
        Dim report As Byte() = Nothing
        Fns798Reports.TryGetValue(Tuple.Create(ParticipationMonthID, FileName), report)
        Return report
    End Function

    Public Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialLocalAgency) Implements IFinanceDataService.GetCaseloadTrialLocalAgency
        Return Table(Of CaseloadTrialLocalAgency).Where(Function(t) t.FiscalYearID = FiscalYearID AndAlso String.Equals(t.AllocationName, AllocationName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialClinic) Implements IFinanceDataService.GetCaseloadTrialClinic
        Return Table(Of CaseloadTrialClinic).Where(Function(t) t.FiscalYearID = FiscalYearID AndAlso String.Equals(t.AllocationName, AllocationName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetStateAgencyInvoiceTransactions() As List(Of StateAgencyInvoice) Implements IFinanceDataService.GetStateAgencyInvoiceTransactions
        Return Table(Of StateAgencyInvoice).All()
    End Function

    ' Fiscal years
    Public Function GetFiscalYears() As List(Of FiscalYear) Implements IFinanceDataService.GetFiscalYears
        Return Table(Of FiscalYear).All()
    End Function

    Public Function SaveFiscalYear(FiscalYear As FiscalYear) As Integer Implements IFinanceDataService.SaveFiscalYear
        Return Table(Of FiscalYear).Save(FiscalYear)
    End Function

    ' Caseload allocations
    Public Function GetCaseloadStateAgencies(FiscalYearID As Integer) As List(Of CaseloadStateAgency) Implements IFinanceDataService.GetCaseloadStateAgencies
        Return Table(Of CaseloadStateAgency).Where(Function(c) c.FiscalYearID = FiscalYearID)
    End Function

    Public Function SaveCaseloadStateAgency(Caseload As CaseloadStateAgency) As Integer Implements IFinanceDataService.SaveCaseloadStateAgency
        Return Table(Of CaseloadStateAgency).Save(Caseload)
    End Function

    Public Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadTrialStateAgency) Implements IFinanceDataService.GetCaseloadTrialStateAgencies
        Return Table(Of CaseloadTrialStateAgency).Where(Function(t) t.FiscalYearID = FiscalYearID AndAlso String.Equals(t.TrialAllocationName, TrialAllocationName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function SaveCaseloadTrialStateAgency(Trial As CaseloadTrialStateAgency) As Integer Implements IFinanceDataService.SaveCaseloadTrialStateAgency
        Return Table(Of CaseloadTrialStateAgency).Save(Trial)
    End Function

    Public Function GetCaseloadTrialAllocations(StateAgencyID As Integer) As List(Of CaseloadTrialAllocation) Implements IFinanceDataService.GetCaseloadTrialAllocations
        Return Table(Of CaseloadTrialAllocation).Where(Function(t) t.StateAgencyID = StateAgencyID)
    End Function

    ''' <summary>The fiscal year of the same type just before that one; 0 when there is none.</summary>
    Private Shared Function PriorFiscalYearID(FiscalYearID As Integer) As Integer
        Dim fy = Table(Of FiscalYear).Find(FiscalYearID)
        If fy Is Nothing Then Return 0
        Dim prior = Table(Of FiscalYear).Where(Function(y) y.YearTypeID = fy.YearTypeID AndAlso y.EndDate < fy.StartDate).OrderByDescending(Function(y) y.EndDate).FirstOrDefault()
        Return If(prior Is Nothing, 0, prior.ID)
    End Function

    Public Function GetLevelInfoByID(ID As Integer) As LevelInfo Implements IFinanceDataService.GetLevelInfoByID
        Return Table(Of LevelInfo).Find(ID)
    End Function

    Public Function GetLevelInfos(FiscalYearID As Integer) As List(Of LevelInfo) Implements IFinanceDataService.GetLevelInfos
        Return Table(Of LevelInfo).Where(Function(l) l.FiscalYearID = FiscalYearID)
    End Function

    Public Function GetCurrentStateLevelInfos() As List(Of LevelInfo) Implements IFinanceDataService.GetCurrentStateLevelInfos
        Dim years = Table(Of FiscalYear).Where(Function(y) y.YearTypeID = YearTypeEnum.SFY AndAlso y.StartDate <= Date.Today AndAlso Date.Today <= y.EndDate).Select(Function(y) y.ID).ToList()
        Return Table(Of LevelInfo).Where(Function(l) years.Contains(l.FiscalYearID))
    End Function

    Public Function GetPreviousStateFiscalYearsWithLevelInfo() As List(Of FiscalYear) Implements IFinanceDataService.GetPreviousStateFiscalYearsWithLevelInfo
        Dim used = Table(Of LevelInfo).All().Select(Function(l) l.FiscalYearID).ToList()
        Return Table(Of FiscalYear).Where(Function(y) y.YearTypeID = YearTypeEnum.SFY AndAlso y.EndDate < Date.Today AndAlso used.Contains(y.ID)).OrderByDescending(Function(y) y.StartDate).ToList()
    End Function

    Public Function SaveLevelInfo(Info As LevelInfo) As Integer Implements IFinanceDataService.SaveLevelInfo
        Return Table(Of LevelInfo).Save(Info)
    End Function

    Public Function DeleteLevelInfo(ID As Integer) As Boolean Implements IFinanceDataService.DeleteLevelInfo
        Return Table(Of LevelInfo).Remove(ID)
    End Function

    Public Function ReplaceLevelCode(FiscalYearID As Integer, Level As Integer, ExistingCodeID As Integer, ReplaceCodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Boolean Implements IFinanceDataService.ReplaceLevelCode
        Dim rows = Table(Of LevelInfo).Where(Function(l) l.FiscalYearID = FiscalYearID AndAlso l.GetLevelID(Level).GetValueOrDefault() = ExistingCodeID AndAlso If(l.IsExpense, IsExpense, IsRevenue))
        For Each l In rows
            Select Case Level
                Case 1 : l.Level1ID = ReplaceCodeID
                Case 2 : l.Level2ID = ReplaceCodeID
                Case 3 : l.Level3ID = ReplaceCodeID
                Case Else : l.Level4ID = ReplaceCodeID
            End Select
        Next
        Return rows.Count > 0
    End Function

    Public Function SaveStateAccountingTransaction(Transaction As StateAccountingTransaction) As Integer Implements IFinanceDataService.SaveStateAccountingTransaction
        Return Table(Of StateAccountingTransaction).Save(Transaction)
    End Function

    Public Function GetStateAccountingTransactionByID(ID As Integer) As StateAccountingTransaction Implements IFinanceDataService.GetStateAccountingTransactionByID
        Return Table(Of StateAccountingTransaction).Find(ID)
    End Function

    Public Function GetStateAccountingTransactionsByAccountingString(AccountingString As String) As List(Of StateAccountingTransaction) Implements IFinanceDataService.GetStateAccountingTransactionsByAccountingString
        Return Table(Of StateAccountingTransaction).Where(Function(t) t.AccountingString = AccountingString)
    End Function

    Public Function GetExpenditureDetails(AgencyID As Integer, IsLocalAgency As Boolean, FundID As Integer, StartDate As Date, EndDate As Date) As List(Of StateAccountingTransaction) Implements IFinanceDataService.GetExpenditureDetails
        Dim rows = Table(Of StateAccountingTransaction).Where(Function(t) If(IsLocalAgency, t.LocalAgencyID, t.StateAgencyID).GetValueOrDefault() = AgencyID AndAlso t.FundID.GetValueOrDefault() = FundID AndAlso t.TransactionDateTime >= StartDate AndAlso t.TransactionDateTime <= EndDate)
        rows.ForEach(Sub(t) t.Levelinfo = Table(Of LevelInfo).Find(t.LevelInfoID))
        Return rows
    End Function

    Public Function SaveStateAccountingPreTransaction(PreTransaction As StateAccountingPreTransaction) As Integer Implements IFinanceDataService.SaveStateAccountingPreTransaction
        Return Table(Of StateAccountingPreTransaction).Save(PreTransaction)
    End Function

    Public Function DeleteStateAccountingPreTransaction(ID As Integer) As Boolean Implements IFinanceDataService.DeleteStateAccountingPreTransaction
        Return Table(Of StateAccountingPreTransaction).Remove(ID)
    End Function

    Public Function GetStateAccountingPreTransactionByID(ID As Integer) As StateAccountingPreTransaction Implements IFinanceDataService.GetStateAccountingPreTransactionByID
        Return Table(Of StateAccountingPreTransaction).Find(ID)
    End Function

    Public Function GetStateAccountingPreTransactionsInRange(StartDate As Date, EndDate As Date) As List(Of StateAccountingPreTransaction) Implements IFinanceDataService.GetStateAccountingPreTransactionsInRange
        Return Table(Of StateAccountingPreTransaction).Where(Function(t) t.StartDate >= StartDate AndAlso t.StartDate <= EndDate)
    End Function

    Public Function GetCaseloadLocalAgencies(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadLocalAgency) Implements IFinanceDataService.GetCaseloadLocalAgencies
        Dim priorID = PriorFiscalYearID(FiscalYearID)
        Dim rows As New List(Of CaseloadLocalAgency)
        For Each agency In Table(Of LocalAgency).Where(Function(a) StateAgencyID = 0 OrElse a.StateAgencyID = StateAgencyID)
            Dim row As CaseloadLocalAgency
            If String.IsNullOrEmpty(TrialAllocationName) Then
                row = Table(Of CaseloadLocalAgency).Where(Function(c) c.LocalAgencyID = agency.ID AndAlso c.FiscalYearID = FiscalYearID).FirstOrDefault()
            Else
                Dim t = Table(Of CaseloadTrialLocalAgency).Where(Function(c) c.LocalAgencyID = agency.ID AndAlso c.FiscalYearID = FiscalYearID AndAlso c.AllocationName = TrialAllocationName).FirstOrDefault()
                row = If(t Is Nothing, Nothing, New CaseloadLocalAgency With {.ID = t.ID, .CaseloadAmount = t.CaseloadAmount, .CalculatedCaseloadAmount = t.CalculatedCaseloadAmount, .IsPublished = t.IsPublished,
                    .PublishReminderDate = t.PublishReminderDate, .OverThresholdPercent = t.OverThresholdPercent, .UnderThresholdPercent = t.UnderThresholdPercent, .Version = t.Version})
            End If
            If row Is Nothing Then
                If StateAgencyID = 0 Then Continue For
                row = New CaseloadLocalAgency
            End If
            row.LocalAgencyID = agency.ID
            row.LocalAgency = agency
            row.FiscalYearID = FiscalYearID
            Dim prior = Table(Of CaseloadLocalAgency).Where(Function(c) c.LocalAgencyID = agency.ID AndAlso c.FiscalYearID = priorID).FirstOrDefault()
            If prior IsNot Nothing Then row.PriorYearCaseload = prior.CaseloadAmount.ToString()
            rows.Add(row)
        Next
        Return rows
    End Function

    Public Function GetCaseloadClinics(StateAgencyID As Integer, LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic) Implements IFinanceDataService.GetCaseloadClinics
        Dim priorID = PriorFiscalYearID(FiscalYearID)
        Dim agencies = Table(Of LocalAgency).Where(Function(a) a.StateAgencyID = StateAgencyID).Select(Function(a) a.ID).ToList()
        Dim rows As New List(Of CaseloadClinic)
        For Each clinic In Table(Of Clinic).Where(Function(c) If(LocalAgencyID > 0, c.LocalAgencyID = LocalAgencyID, agencies.Contains(c.LocalAgencyID)))
            Dim row As CaseloadClinic
            If String.IsNullOrEmpty(TrialAllocationName) Then
                row = Table(Of CaseloadClinic).Where(Function(c) c.ClinicID = clinic.ID AndAlso c.FiscalYearID = FiscalYearID).FirstOrDefault()
            Else
                Dim t = Table(Of CaseloadTrialClinic).Where(Function(c) c.ClinicID = clinic.ID AndAlso c.FiscalYearID = FiscalYearID AndAlso c.AllocationName = TrialAllocationName).FirstOrDefault()
                row = If(t Is Nothing, Nothing, New CaseloadClinic With {.ID = t.ID, .CaseloadAmount = t.CaseloadAmount, .CalculatedCaseloadAmount = t.CalculatedCaseloadAmount, .IsPublished = t.IsPublished,
                    .PublishReminderDate = t.PublishReminderDate, .OverThresholdPercent = t.OverThresholdPercent, .UnderThresholdPercent = t.UnderThresholdPercent, .Version = t.Version})
            End If
            If row Is Nothing Then row = New CaseloadClinic
            row.ClinicID = clinic.ID
            row.Clinic = clinic
            row.FiscalYearID = FiscalYearID
            Dim prior = Table(Of CaseloadClinic).Where(Function(c) c.ClinicID = clinic.ID AndAlso c.FiscalYearID = priorID).FirstOrDefault()
            If prior IsNot Nothing Then row.PriorYearCaseload = prior.CaseloadAmount.ToString()
            rows.Add(row)
        Next
        Return rows
    End Function

    Public Function GetClinicCaseloadExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Decimal Implements IFinanceDataService.GetClinicCaseloadExcludingLocalAgency
        Dim agency = Table(Of LocalAgency).Find(LocalAgencyID)
        If agency Is Nothing Then Return 0
        Return GetCaseloadClinics(agency.StateAgencyID, 0, FiscalYearID, TrialAllocationName).Where(Function(c) c.Clinic.LocalAgencyID <> LocalAgencyID).Sum(Function(c) c.CaseloadAmount)
    End Function

    Public Sub SaveCaseloadLocalAgencies(Caseloads As List(Of CaseloadLocalAgency)) Implements IFinanceDataService.SaveCaseloadLocalAgencies
        Caseloads.ForEach(Sub(c) Table(Of CaseloadLocalAgency).Save(c))
    End Sub

    Public Sub SaveCaseloadClinics(Caseloads As List(Of CaseloadClinic), UpdateLocalAgencyCaseload As Boolean) Implements IFinanceDataService.SaveCaseloadClinics
        Caseloads.ForEach(Sub(c) Table(Of CaseloadClinic).Save(c))
        If Not UpdateLocalAgencyCaseload Then Return
        For Each c In Caseloads
            Dim clinic = Table(Of Clinic).Find(c.ClinicID)
            If clinic Is Nothing Then Continue For
            Dim clinicIDs = Table(Of Clinic).Where(Function(x) x.LocalAgencyID = clinic.LocalAgencyID).Select(Function(x) x.ID).ToList()
            Dim row = Table(Of CaseloadLocalAgency).Where(Function(x) x.LocalAgencyID = clinic.LocalAgencyID AndAlso x.FiscalYearID = c.FiscalYearID).FirstOrDefault()
            If row Is Nothing Then row = New CaseloadLocalAgency With {.LocalAgencyID = clinic.LocalAgencyID, .FiscalYearID = c.FiscalYearID}
            row.CaseloadAmount = Table(Of CaseloadClinic).Where(Function(x) clinicIDs.Contains(x.ClinicID) AndAlso x.FiscalYearID = c.FiscalYearID).Sum(Function(x) x.CaseloadAmount)
            Table(Of CaseloadLocalAgency).Save(row)
        Next
    End Sub

    Public Sub SaveCaseloadTrialLocalAgencies(Caseloads As List(Of CaseloadTrialLocalAgency)) Implements IFinanceDataService.SaveCaseloadTrialLocalAgencies
        Caseloads.ForEach(Sub(c) Table(Of CaseloadTrialLocalAgency).Save(c))
    End Sub

    Public Sub SaveCaseloadTrialClinics(Caseloads As List(Of CaseloadTrialClinic), UpdateLocalAgencyCaseload As Boolean) Implements IFinanceDataService.SaveCaseloadTrialClinics
        Caseloads.ForEach(Sub(c) Table(Of CaseloadTrialClinic).Save(c))
        If Not UpdateLocalAgencyCaseload Then Return
        For Each c In Caseloads
            Dim clinic = Table(Of Clinic).Find(c.ClinicID)
            If clinic Is Nothing Then Continue For
            Dim clinicIDs = Table(Of Clinic).Where(Function(x) x.LocalAgencyID = clinic.LocalAgencyID).Select(Function(x) x.ID).ToList()
            Dim row = Table(Of CaseloadTrialLocalAgency).Where(Function(x) x.LocalAgencyID = clinic.LocalAgencyID AndAlso x.FiscalYearID = c.FiscalYearID AndAlso x.AllocationName = c.AllocationName).FirstOrDefault()
            If row Is Nothing Then row = New CaseloadTrialLocalAgency With {.LocalAgencyID = clinic.LocalAgencyID, .FiscalYearID = c.FiscalYearID, .AllocationName = c.AllocationName, .Version = c.Version}
            row.CaseloadAmount = Table(Of CaseloadTrialClinic).Where(Function(x) clinicIDs.Contains(x.ClinicID) AndAlso x.FiscalYearID = c.FiscalYearID AndAlso x.AllocationName = c.AllocationName).Sum(Function(x) x.CaseloadAmount)
            Table(Of CaseloadTrialLocalAgency).Save(row)
        Next
    End Sub

    ' --- end b8 ---
    ' Food-benefit and M-O operations
    Public Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Object Implements IFinanceDataService.GetMonthEndCloseByParticipationMonth
        Throw Lacks("MonthEndClose data behind GetMonthEndCloseByParticipationMonth")
    End Function

    Public Function GetFoodBenefitDetails(EnrollmentOrExtensions As Object, Lostorbconvert As Object, PurchaseCategoryList As Object, Month As Object, StateAgencyID As Integer) As List(Of MonthEndClose) Implements IFinanceDataService.GetFoodBenefitDetails
        Throw Lacks("MonthEndClose data behind GetFoodBenefitDetails")
    End Function

    Public Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose Implements IFinanceDataService.GetLastClosedMonth
        Return Table(Of MonthEndClose).Find(CInt(GetStateAgencyID))
    End Function

    Public Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose) Implements IFinanceDataService.GetAllClosedMonths
        Throw Lacks("MonthEndClose data behind GetAllClosedMonths")
    End Function

    Public Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer) Implements IFinanceDataService.GetClosedParticipationMonthIDs
        Throw Lacks("MonthEndClose data behind GetClosedParticipationMonthIDs")
    End Function

    Public Function GetPage(StartRecord As Object, RecordCount As Object, SortFields As Object, Filter As Object) As Object Implements IFinanceDataService.GetPage
        Throw Lacks("MedicaidBillingDetail data behind GetPage")
    End Function

    Public Function GetRecordCount(Filter As Object) As Object Implements IFinanceDataService.GetRecordCount
        Throw Lacks("MedicaidBillingDetail data behind GetRecordCount")
    End Function

    Public Function GetPreviews(PageSize As Object, RecordCount As Object, SortFields As Object, Filter As Object) As List(Of MedicaidBillingDetail) Implements IFinanceDataService.GetPreviews
        Throw Lacks("MedicaidBillingDetail data behind GetPreviews")
    End Function

    Public Function SaveStatuses(UpdatedDetails As Object) As Integer Implements IFinanceDataService.SaveStatuses
        Throw Lacks("MedicaidBillingDetail data behind SaveStatuses")
    End Function

    Public Function GetFileDates() As List(Of MedicaidBillingFile) Implements IFinanceDataService.GetFileDates
        Throw Lacks("MedicaidBillingFile data behind GetFileDates")
    End Function

    Public Function GetByID(ID As Integer) As MedicaidBillingFile Implements IFinanceDataService.GetByID
        Return Table(Of MedicaidBillingFile).Find(CInt(ID))
    End Function

    Public Function GetFiltered(Filter As Object) As Object Implements IFinanceDataService.GetFiltered
        Throw Lacks("MedicaidBillingFile data behind GetFiltered")
    End Function

    Public Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of MonthlyTotalWICCategory) Implements IFinanceDataService.GetMonthlyTotalWICCategoriesInRange
        Return Table(Of MonthlyTotalWICCategory).Where(Function(t) t.StateAgencyID = StateAgencyID AndAlso t.MonthStartDate >= StartDate AndAlso t.MonthStartDate <= EndDate)
    End Function

    ' Funds and grants
    Public Function GetAllFunds() As List(Of Fund) Implements IFinanceDataService.GetAllFunds
        Return Table(Of Fund).All()
    End Function

    Public Function GetFundByID(ID As Integer) As Fund Implements IFinanceDataService.GetFundByID
        Return Table(Of Fund).Find(ID)
    End Function

    Public Function GetFundByLevelInfoID(LevelInfoID As Integer) As Fund Implements IFinanceDataService.GetFundByLevelInfoID
        Dim line = Table(Of LevelInfo).Find(LevelInfoID)
        Return If(line Is Nothing, Nothing, Table(Of Fund).Find(line.FundID))
    End Function

    Public Function GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer, FiscalYearID As Integer?, AsOf As Date?) As Integer Implements IFinanceDataService.GetFundIDByExpenseRevenueCategory
        Dim yearIDs = If(FiscalYearID.HasValue, New List(Of Integer) From {FiscalYearID.Value}, Table(Of FiscalYear).Where(Function(y) AsOf.HasValue AndAlso y.StartDate <= AsOf.Value AndAlso AsOf.Value <= y.EndDate).Select(Function(y) y.ID).ToList())
        Return Table(Of LevelInfo).Where(Function(l) l.ExpenseRevenueCategoryID = ExpenseRevenueCategoryID AndAlso yearIDs.Contains(l.FiscalYearID)).Select(Function(l) l.FundID).FirstOrDefault()
    End Function

    Public Function GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer) As List(Of Integer) Implements IFinanceDataService.GetAllFundIDsByExpenseRevenueCategory
        Return Table(Of LevelInfo).Where(Function(l) l.ExpenseRevenueCategoryID = ExpenseRevenueCategoryID).Select(Function(l) l.FundID).Distinct().ToList()
    End Function

    Public Function GetFundBreakdownByFiscalYear(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Tuple(Of String, Decimal)) Implements IFinanceDataService.GetFundBreakdownByFiscalYear
        Return (From g In Table(Of Grant).Where(Function(x) x.StateAgencyID = StateAgencyID AndAlso Not x.IsDeleted)
                From a In g.GrantAllocations Where a.FundID = FundID AndAlso a.FiscalYearID = FiscalYearID
                Select Tuple.Create(g.GrantTitle, a.AllocationAmount.GetValueOrDefault())).ToList()
    End Function

    Public Function GetFundAmountByFiscalYear(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal Implements IFinanceDataService.GetFundAmountByFiscalYear
        Return GetFundBreakdownByFiscalYear(FundID, FiscalYearID, StateAgencyID).Sum(Function(t) t.Item2)
    End Function

    Public Function SaveGrant(Grant As Grant) As Integer Implements IFinanceDataService.SaveGrant
        Dim id = Table(Of Grant).Save(Grant)
        For Each a In Grant.GrantAllocations
            a.GrantID = id
        Next
        Return id
    End Function

    Public Function GetAllGrants(GrantTypeID As Integer, GrantYear As Integer) As List(Of Grant) Implements IFinanceDataService.GetAllGrants
        Return Table(Of Grant).Where(Function(g) Not g.IsDeleted AndAlso (GrantTypeID = 0 OrElse g.GrantTypeID = GrantTypeID) AndAlso g.GrantStartDate.Year <= GrantYear AndAlso GrantYear <= g.GrantEndDate.Year)
    End Function

    Public Sub FinishSoftDeletionOfGrant(GrantID As Integer) Implements IFinanceDataService.FinishSoftDeletionOfGrant
        Dim g = Table(Of Grant).Find(GrantID)
        If g IsNot Nothing AndAlso g.IsDeleted Then Table(Of Grant).Remove(GrantID)
    End Sub

    ' FNS-798 reports
    Public Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of FNS798Report) Implements IFinanceDataService.GetFNS798ReportByParticipationMonthID
        Return Table(Of FNS798Report).Where(Function(r) r.ParticipationMonthID = ParticipationMonthID)
    End Function

    Public Function SaveFNS798Report(Report As FNS798Report, Content As Byte()) As Integer Implements IFinanceDataService.SaveFNS798Report
        Dim id = Table(Of FNS798Report).Save(Report)
        If Report.Filename IsNot Nothing AndAlso Content IsNot Nothing Then Fns798Reports(Tuple.Create(Report.ParticipationMonthID, Report.Filename)) = Content
        Return id
    End Function

    ' Forecast components
    Public Function GetAllFoodCostInflationForecastComponents() As List(Of ForecastComponentFoodCostInflation) Implements IFinanceDataService.GetAllFoodCostInflationForecastComponents
        Return Table(Of ForecastComponentFoodCostInflation).All()
    End Function

    Public Function SaveForecastComponentFoodCostInflation(Component As ForecastComponentFoodCostInflation) As ForecastComponentFoodCostInflation Implements IFinanceDataService.SaveForecastComponentFoodCostInflation
        If Component.ForecastComponent IsNot Nothing Then Component.ForecastComponentID = Table(Of ForecastComponent).Save(Component.ForecastComponent)
        Dim id = Table(Of ForecastComponentFoodCostInflation).Save(Component)
        If Component.ForecastComponentFoodCategoryInflations IsNot Nothing Then
            For Each r In Component.ForecastComponentFoodCategoryInflations
                r.ForecastComponentFoodCostInflationID = id
                Table(Of ForecastComponentFoodCategoryInflation).Save(r)
            Next
        End If
        Return Component
    End Function

    Public Function DeleteForecastComponentFoodCostInflation(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentFoodCostInflation
        Dim c = Table(Of ForecastComponentFoodCostInflation).Find(ID)
        If c Is Nothing Then Return False
        For Each r In Table(Of ForecastComponentFoodCategoryInflation).Where(Function(x) x.ForecastComponentFoodCostInflationID = ID)
            Table(Of ForecastComponentFoodCategoryInflation).Remove(r.ID)
        Next
        Table(Of ForecastComponent).Remove(c.ForecastComponentID)
        Return Table(Of ForecastComponentFoodCostInflation).Remove(ID)
    End Function

    Public Function DeleteForecastComponentFoodCategoryInflation(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentFoodCategoryInflation
        Return Table(Of ForecastComponentFoodCategoryInflation).Remove(ID)
    End Function

    Public Function GetAllRebateContractChangeForecastComponents() As List(Of ForecastComponentRebateContractChange) Implements IFinanceDataService.GetAllRebateContractChangeForecastComponents
        Return Table(Of ForecastComponentRebateContractChange).All()
    End Function

    Public Function SaveForecastComponentRebateContractChange(Component As ForecastComponentRebateContractChange) As ForecastComponentRebateContractChange Implements IFinanceDataService.SaveForecastComponentRebateContractChange
        If Component.ForecastComponent IsNot Nothing Then Component.ForecastComponentID = Table(Of ForecastComponent).Save(Component.ForecastComponent)
        Table(Of ForecastComponentRebateContractChange).Save(Component)
        Return Component
    End Function

    Public Function DeleteForecastComponentRebateContractChange(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentRebateContractChange
        Return DeleteComponent(Of ForecastComponentRebateContractChange)(ID)
    End Function

    Public Function GetAllWaitListForecastComponents() As List(Of ForecastComponentWaitList) Implements IFinanceDataService.GetAllWaitListForecastComponents
        Return Table(Of ForecastComponentWaitList).All()
    End Function

    Public Function SaveForecastComponentWaitList(Component As ForecastComponentWaitList) As ForecastComponentWaitList Implements IFinanceDataService.SaveForecastComponentWaitList
        If Component.ForecastComponent IsNot Nothing Then Component.ForecastComponentID = Table(Of ForecastComponent).Save(Component.ForecastComponent)
        Table(Of ForecastComponentWaitList).Save(Component)
        Return Component
    End Function

    Public Function DeleteForecastComponentWaitList(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentWaitList
        Return DeleteComponent(Of ForecastComponentWaitList)(ID)
    End Function

    ''' <summary>Removes the component record and its ForecastComponent; False when there was none.</summary>
    Private Shared Function DeleteComponent(Of T As ForecastComponentBaseClass)(ID As Integer) As Boolean
        Dim c = Table(Of T).Find(ID)
        If c Is Nothing Then Return False
        Table(Of ForecastComponent).Remove(c.ForecastComponentID)
        Return Table(Of T).Remove(ID)
    End Function

    Public Function SaveForecastComponentFoodBasket(Component As ForecastComponentFoodBasket) As ForecastComponentFoodBasket Implements IFinanceDataService.SaveForecastComponentFoodBasket
        If Component.ForecastComponent IsNot Nothing Then Component.ForecastComponentID = Table(Of ForecastComponent).Save(Component.ForecastComponent)
        Table(Of ForecastComponentFoodBasket).Save(Component)
        Return Component
    End Function

    Public Function GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID As Integer) As List(Of ForecastComponentFoodPrescription) Implements IFinanceDataService.GetForecastComponentFoodPrescriptions
        Return Table(Of ForecastComponentFoodPrescription).Where(Function(p) p.ForecastComponentFoodBasketID = ForecastComponentFoodBasketID)
    End Function

    Public Sub SaveForecastComponentFoodPrescriptions(Prescriptions As List(Of ForecastComponentFoodPrescription)) Implements IFinanceDataService.SaveForecastComponentFoodPrescriptions
        For Each p In Prescriptions
            Table(Of ForecastComponentFoodPrescription).Save(p)
        Next
    End Sub

    ' Fund year-end closings, conversions and allocations
    Public Function GetFundYearsEndClose(FundID As Integer?) As List(Of FundYearEndClose) Implements IFinanceDataService.GetFundYearsEndClose
        Return Table(Of FundYearEndClose).Where(Function(c) Not FundID.HasValue OrElse c.FundID = FundID.Value)
    End Function

    Public Function SaveFundYearEndClose(Closing As FundYearEndClose) As Integer Implements IFinanceDataService.SaveFundYearEndClose
        Return Table(Of FundYearEndClose).Save(Closing)
    End Function

    Public Function GetFundConversionByID(ID As Integer) As FundConversion Implements IFinanceDataService.GetFundConversionByID
        Return Table(Of FundConversion).Find(ID)
    End Function

    Public Function GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID As Integer, StateAgencyID As Integer) As List(Of FundConversion) Implements IFinanceDataService.GetFundConversionsByFiscalYearAndStateAgency
        Return Table(Of FundConversion).Where(Function(c) c.FiscalYearID = FiscalYearID AndAlso c.StateAgencyID = StateAgencyID)
    End Function

    Public Function SaveFundConversion(Conversion As FundConversion) As Integer Implements IFinanceDataService.SaveFundConversion
        Return Table(Of FundConversion).Save(Conversion)
    End Function

    Public Function SaveFundAllocation(Allocation As FundAllocation) As Integer Implements IFinanceDataService.SaveFundAllocation
        If Allocation.ID = 0 Then Allocation.Version = Table(Of FundAllocation).Where(Function(a) a.FundID = Allocation.FundID AndAlso a.FiscalYearID = Allocation.FiscalYearID).Count + 1
        If Allocation.CreatedDate = Date.MinValue Then Allocation.CreatedDate = Date.Now
        Return Table(Of FundAllocation).Save(Allocation)
    End Function

    Public Function GetFundAllocationVersions(FundID As Integer, FiscalYearID As Integer) As Dictionary(Of Integer, Date) Implements IFinanceDataService.GetFundAllocationVersions
        Return Table(Of FundAllocation).Where(Function(a) a.FundID = FundID AndAlso a.FiscalYearID = FiscalYearID).ToDictionary(Function(a) a.Version, Function(a) a.CreatedDate)
    End Function

    Public Function GetLatestFundAllocation(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?) As FundAllocation Implements IFinanceDataService.GetLatestFundAllocation
        Dim latest = Table(Of FundAllocation).Where(Function(a) a.FundID = FundID AndAlso a.FiscalYearID = FiscalYearID).OrderBy(Function(a) a.Version).LastOrDefault()
        If latest Is Nothing OrElse Not LocalAgencyID.HasValue OrElse latest.FundAllocationDetailClinics Is Nothing Then Return latest
        Dim clinicIDs = Table(Of Clinic).Where(Function(c) c.LocalAgencyID = LocalAgencyID.Value).Select(Function(c) c.ID).ToList()
        Return New FundAllocation With {.ID = latest.ID, .CreatedDate = latest.CreatedDate, .FundID = latest.FundID, .FiscalYearID = latest.FiscalYearID, .Version = latest.Version,
                                        .IsPublished = latest.IsPublished, .StateAllocation = latest.StateAllocation, .FundAllocationDetails = latest.FundAllocationDetails,
                                        .FundAllocationDetailClinics = latest.FundAllocationDetailClinics.Where(Function(d) clinicIDs.Contains(d.ClinicID)).ToList()}
    End Function

    ' Forecast models
    Public Function GetAllForecastModels(StateAgencyID As Integer) As List(Of ForecastModel) Implements IFinanceDataService.GetAllForecastModels
        Return Table(Of ForecastModel).Where(Function(m) m.StateAgencyID = StateAgencyID)
    End Function

    ' Fund allocation search
    Public Function GetFundAllocationDetails(FundID As Integer, FiscalYearID As Integer, Version As Integer, LocalAgencyID As Integer?) As List(Of FundAllocationDetailSearchResult) Implements IFinanceDataService.GetFundAllocationDetails
        Dim a = Table(Of FundAllocation).Where(Function(x) x.FundID = FundID AndAlso x.FiscalYearID = FiscalYearID AndAlso x.Version = Version).FirstOrDefault()
        If a Is Nothing Then Return New List(Of FundAllocationDetailSearchResult)
        Dim audit = Function(r As FundAllocationDetailSearchResult) As FundAllocationDetailSearchResult
                        r.CreatedDate = a.CreatedDate : r.CreatedByAppUserID = a.CreatedByAppUserID : r.LastModifiedDate = a.LastModifiedDate : r.LastModifiedByAppUserID = a.LastModifiedByAppUserID
                        Return r
                    End Function
        If LocalAgencyID.HasValue Then
            Return (From d In If(a.FundAllocationDetailClinics, New List(Of FundAllocationDetailClinic))
                    Let c = Table(Of Clinic).Find(d.ClinicID) Where c IsNot Nothing AndAlso c.LocalAgencyID = LocalAgencyID.Value
                    Select audit(New FundAllocationDetailSearchResult With {.Name = c.ClinicName, .AllocationAmount = d.AllocationAmount, .CalculatedAllocationAmount = d.CalculatedAllocationAmount})).ToList()
        End If
        Return (From d In If(a.FundAllocationDetails, New List(Of FundAllocationDetail))
                Select audit(New FundAllocationDetailSearchResult With {.Name = Table(Of LocalAgency).Find(d.LocalAgencyID)?.DisplayName, .AllocationAmount = d.AllocationAmount, .CalculatedAllocationAmount = d.CalculatedAllocationAmount})).ToList()
    End Function

    ' Participation and cost forecast components
    Public Function GetAllForecastComponentParticipationTrendByMonths() As List(Of ForecastComponentParticipationTrendByMonth) Implements IFinanceDataService.GetAllForecastComponentParticipationTrendByMonths
        Return Table(Of ForecastComponentParticipationTrendByMonth).All()
    End Function

    Public Function DeleteForecastComponentParticipationTrendByMonth(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentParticipationTrendByMonth
        Return DeleteComponent(Of ForecastComponentParticipationTrendByMonth)(ID)
    End Function

    Public Function GetAllForecastComponentSeasonalityFoodCosts() As List(Of ForecastComponentSeasonalityFoodCost) Implements IFinanceDataService.GetAllForecastComponentSeasonalityFoodCosts
        Return Table(Of ForecastComponentSeasonalityFoodCost).All()
    End Function

    Public Function DeleteForecastComponentSeasonalityFoodCost(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentSeasonalityFoodCost
        Return DeleteComponent(Of ForecastComponentSeasonalityFoodCost)(ID)
    End Function

    Public Function GetAllForecastComponentExternalFactors() As List(Of ForecastComponentExternalFactor) Implements IFinanceDataService.GetAllForecastComponentExternalFactors
        Return Table(Of ForecastComponentExternalFactor).All()
    End Function

    Public Function DeleteForecastComponentExternalFactor(ID As Integer) As Boolean Implements IFinanceDataService.DeleteForecastComponentExternalFactor
        Return DeleteComponent(Of ForecastComponentExternalFactor)(ID)
    End Function

    Public Function GetAllForecastComponentParticipationGrowths() As List(Of ForecastComponentParticipationGrowth) Implements IFinanceDataService.GetAllForecastComponentParticipationGrowths
        Return Table(Of ForecastComponentParticipationGrowth).All()
    End Function

    Public Function GetFirstLevelDescription(IsExpense As Boolean) As LevelDescription Implements IFinanceDataService.GetFirstLevelDescription
        Return Table(Of LevelDescription).Where(Function(d) d.IsExpense = IsExpense).FirstOrDefault()
    End Function

    Public Function GetAlgorithm(ID As Integer) As Algorithm Implements IFinanceDataService.GetAlgorithm
        Return Table(Of Algorithm).Find(ID)
    End Function

    Public Function GetAlgorithmsByAlgorithmDomainID(DomainID As Integer, IncludeCustom As Boolean) As List(Of Algorithm) Implements IFinanceDataService.GetAlgorithmsByAlgorithmDomainID
        ' No built-in calculations are kept here: with or without them the list is the stored one.
        Return Table(Of Algorithm).Where(Function(a) a.ctAlgorithmDomainID = DomainID)
    End Function

    Public Function SaveAlgorithm(Algorithm As Algorithm) As Integer Implements IFinanceDataService.SaveAlgorithm
        Return Table(Of Algorithm).Save(Algorithm)
    End Function

    Public Sub DeleteAlgorithm(ID As Integer) Implements IFinanceDataService.DeleteAlgorithm
        Table(Of Algorithm).Remove(ID)
    End Sub

    Public Function GetStateAccountingYearEndConversions(FiscalYearID As Integer, IsBackSpend As Boolean) As List(Of StateAccountingYearEndConversion) Implements IFinanceDataService.GetStateAccountingYearEndConversions
        Return Table(Of StateAccountingYearEndConversion).Where(Function(c) c.FiscalYearID = FiscalYearID AndAlso c.IsBackSpend = IsBackSpend).OrderBy(Function(c) c.ID).ToList()
    End Function

    Public Function SaveStateAccountingYearEndConversion(Conversion As StateAccountingYearEndConversion) As Integer Implements IFinanceDataService.SaveStateAccountingYearEndConversion
        Return Table(Of StateAccountingYearEndConversion).Save(Conversion)
    End Function

    Public Function GetAllLevel1() As List(Of Level1) Implements IFinanceDataService.GetAllLevel1
        Return Table(Of Level1).All()
    End Function

    Public Function SaveLevel1(Level As Level1) As Integer Implements IFinanceDataService.SaveLevel1
        Return Table(Of Level1).Save(Level)
    End Function

    Public Function GetAllLevel2() As List(Of Level2) Implements IFinanceDataService.GetAllLevel2
        Return Table(Of Level2).All()
    End Function

    Public Function SaveLevel2(Level As Level2) As Integer Implements IFinanceDataService.SaveLevel2
        Return Table(Of Level2).Save(Level)
    End Function

    Public Function GetAllLevel3() As List(Of Level3) Implements IFinanceDataService.GetAllLevel3
        Return Table(Of Level3).All()
    End Function

    Public Function SaveLevel3(Level As Level3) As Integer Implements IFinanceDataService.SaveLevel3
        Return Table(Of Level3).Save(Level)
    End Function

    Public Function GetAllLevel4() As List(Of Level4) Implements IFinanceDataService.GetAllLevel4
        Return Table(Of Level4).All()
    End Function

    Public Function SaveLevel4(Level As Level4) As Integer Implements IFinanceDataService.SaveLevel4
        Return Table(Of Level4).Save(Level)
    End Function

    Public Function SaveLevelDescription(Description As LevelDescription) As Integer Implements IFinanceDataService.SaveLevelDescription
        Return Table(Of LevelDescription).Save(Description)
    End Function

    Public Function GetRebateContract(ID As Integer) As RebateContract Implements IFinanceDataService.GetRebateContract
        Return Table(Of RebateContract).Find(ID)
    End Function

    Public Function GetRebateContracts(FormulaSupplierID As Integer?, StartDate As Date?, EndDate As Date?, IsForecastingModel As Boolean) As List(Of RebateContract) Implements IFinanceDataService.GetRebateContracts
        Return Table(Of RebateContract).Where(Function(c) c.IsForecastingModel = IsForecastingModel AndAlso
            (Not FormulaSupplierID.HasValue OrElse c.FormulaSupplierID = FormulaSupplierID.Value) AndAlso
            (Not StartDate.HasValue OrElse c.ContractEndDate >= StartDate.Value) AndAlso
            (Not EndDate.HasValue OrElse c.ContractStartDate <= EndDate.Value))
    End Function

    Public Function SaveRebateContract(Contract As RebateContract) As RebateContract Implements IFinanceDataService.SaveRebateContract
        Return Table(Of RebateContract).Find(Table(Of RebateContract).Save(Contract))
    End Function

    Public Function GetRebateInvoices() As List(Of RebateInvoice) Implements IFinanceDataService.GetRebateInvoices
        Dim invoices = Table(Of RebateInvoice).All()
        For Each invoice In invoices
            If invoice.StateAccountingPreTransactionID.HasValue Then invoice.StateAccountingPreTransaction = Table(Of StateAccountingPreTransaction).Find(invoice.StateAccountingPreTransactionID.Value)
        Next
        Return invoices
    End Function

    Public Function SaveStateAgencyInvoice(Invoice As StateAgencyInvoice) As Integer Implements IFinanceDataService.SaveStateAgencyInvoice
        Return Table(Of StateAgencyInvoice).Save(Invoice)
    End Function

    Public Function GetLastStateAgencyInvoice(IsEBT As Boolean) As StateAgencyInvoice Implements IFinanceDataService.GetLastStateAgencyInvoice
        Return Table(Of StateAgencyInvoice).Where(Function(i) i.IsEBT.GetValueOrDefault() = IsEBT).OrderBy(Function(i) i.LastRedemptionDate).LastOrDefault()
    End Function

    Public Function SaveStateAgencyInvoiceSetting(Setting As StateAgencyInvoiceSetting) As Integer Implements IFinanceDataService.SaveStateAgencyInvoiceSetting
        Return Table(Of StateAgencyInvoiceSetting).Save(Setting)
    End Function

    Public Function SaveYearEndClose(Closing As YearEndClose) As Integer Implements IFinanceDataService.SaveYearEndClose
        Return Table(Of YearEndClose).Save(Closing)
    End Function

    Public Function IsFiscalYearClosed(FiscalYearID As Integer, StateAgencyID As Integer) As Boolean Implements IFinanceDataService.IsFiscalYearClosed
        Return Table(Of YearEndClose).Where(Function(c) c.FiscalYearID = FiscalYearID AndAlso c.StateAgencyID = StateAgencyID).Any()
    End Function

    Public Function SaveMonthEndClose(Close As MonthEndClose) As Integer Implements IFinanceDataService.SaveMonthEndClose
        Return Table(Of MonthEndClose).Save(Close)
    End Function

    Public Function SearchRebateContractsForSubcategory(FoodSubcategoryID As Integer) As List(Of RebateContractSubcatData) Implements IFinanceDataService.SearchRebateContractsForSubcategory
        Return Table(Of RebateContract).Where(Function(c) c.RebateContractDetails IsNot Nothing AndAlso c.RebateContractDetails.Any(Function(d) d.FoodSubcategoryID = FoodSubcategoryID)).
            Select(Function(c) New RebateContractSubcatData With {.RebateContractID = c.ID, .ContractId = c.ContractId, .ContractStartDate = c.ContractStartDate, .ContractEndDate = c.ContractEndDate}).ToList()
    End Function

    Public Function GetRebateInvoiceAdjustments(RebateInvoiceID As Integer) As List(Of RebateInvoiceAdjustment) Implements IFinanceDataService.GetRebateInvoiceAdjustments
        Return Table(Of RebateInvoiceAdjustment).Where(Function(a) a.RebateInvoiceID = RebateInvoiceID)
    End Function

    Public Function SaveRebateInvoiceAdjustment(Adjustment As RebateInvoiceAdjustment) As Integer Implements IFinanceDataService.SaveRebateInvoiceAdjustment
        Return Table(Of RebateInvoiceAdjustment).Save(Adjustment)
    End Function

    Public Function SaveRebateInvoice(Invoice As RebateInvoice) As Integer Implements IFinanceDataService.SaveRebateInvoice
        Return Table(Of RebateInvoice).Save(Invoice)
    End Function

    Public Function GetRebateConfigurations() As List(Of RebateConfiguration) Implements IFinanceDataService.GetRebateConfigurations
        Return Table(Of RebateConfiguration).All()
    End Function

    Public Function ReadRebateInvoiceDetailFile(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements IFinanceDataService.ReadRebateInvoiceDetailFile
        Dim detail As String = Path.Combine(If(ConfigurationManager.AppSettings("RebateInvoiceDirectory"), ""), Path.GetFileName(FileName))
        If Not File.Exists(detail) Then
            ErrorDescription = "Rebate invoice detail file not found: " & FileName
            Return False
        End If
        FileStream = File.ReadAllText(detail)
        Return True
    End Function

    Public Function GetRebateInvoicePurchaseDetails(RebateInvoiceID As Integer) As List(Of RebateInvoicePurchaseDetail) Implements IFinanceDataService.GetRebateInvoicePurchaseDetails
        Return Table(Of RebateInvoicePurchaseDetail).Where(Function(d) d.RebateInvoiceID = RebateInvoiceID)
    End Function

    Public Function CalculateRebateInvoicePurchaseDetails(LastInvoiceDate As Date?, LastRedemptionDate As Date, FormulaSupplierID As Integer, IsEBT As Boolean, ContractId As String) As List(Of RebateInvoicePurchaseDetail) Implements IFinanceDataService.CalculateRebateInvoicePurchaseDetails
        Dim contract = Table(Of RebateContract).Where(Function(c) c.FormulaSupplierID = FormulaSupplierID AndAlso String.Equals(c.ContractId, ContractId, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
        If contract Is Nothing OrElse contract.RebateContractDetails Is Nothing Then Return New List(Of RebateInvoicePurchaseDetail)
        Dim inPeriod = Function(d As Date) (Not LastInvoiceDate.HasValue OrElse d.Date > LastInvoiceDate.Value.Date) AndAlso d.Date <= LastRedemptionDate.Date
        Dim result As New List(Of RebateInvoicePurchaseDetail)
        For Each detail In contract.RebateContractDetails
            Dim d = detail
            Dim cans As Decimal
            If IsEBT Then
                cans = Table(Of EBTRedemptionTransaction).Where(Function(t) inPeriod(t.PaidDate) AndAlso t.EBTRedemptionTransactionDetails IsNot Nothing).
                    SelectMany(Function(t) t.EBTRedemptionTransactionDetails).
                    Where(Function(x) If(d.UPCID <> 0, x.UPCID = d.UPCID, x.BenefitFoodSubcategoryID = d.FoodSubcategoryID)).Sum(Function(x) CDec(x.PaidQuantity))
            Else
                cans = Table(Of FoodInstrument).Where(Function(f) f.PaidAmount <> 0D AndAlso inPeriod(f.PaidDate) AndAlso f.FoodInstrumentDetails IsNot Nothing).
                    SelectMany(Function(f) f.FoodInstrumentDetails).Where(Function(x) x.FoodSubcategoryID = d.FoodSubcategoryID).Sum(Function(x) CDec(x.Quantity))
            End If
            result.Add(New RebateInvoicePurchaseDetail With {.UPCID = d.UPCID, .FoodSubcategoryID = d.FoodSubcategoryID, .EffectiveDate = d.EffectiveStartDate,
                                                             .RebateAmount = d.RebateAmount, .FormulaCans = cans, .AlgorithmID = If(d.AlgorithmID = 0, CType(Nothing, Integer?), d.AlgorithmID)})
        Next
        Return result
    End Function

    Public Function ChangePrescriptionsForRebateContract(PriorEffectiveDate As Date, NewEffectiveDate As Date, FoodSubcategories As List(Of Tuple(Of Integer, Integer))) As Boolean Implements IFinanceDataService.ChangePrescriptionsForRebateContract
        Dim prescriptions = Table(Of FoodPrescription).Where(Function(p) p.PrescriptionDate.Date >= PriorEffectiveDate.Date).Select(Function(p) p.ID).ToList()
        For Each pair In If(FoodSubcategories, New List(Of Tuple(Of Integer, Integer)))
            Dim prior = pair.Item1
            For Each detail In Table(Of FoodPrescriptionDetail).Where(Function(d) d.FoodSubcategoryID = prior AndAlso prescriptions.Contains(d.FoodPrescriptionID))
                detail.FoodSubcategoryID = pair.Item2
                detail.FoodSubcategory = Nothing
                Table(Of FoodPrescriptionDetail).Save(detail)
            Next
        Next
        Return True
    End Function

End Class
