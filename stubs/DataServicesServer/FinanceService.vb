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

    ' b2: fiscal years
    Public Function GetFiscalYears() As List(Of FiscalYear) Implements IFinanceDataService.GetFiscalYears
        Return Table(Of FiscalYear).All()
    End Function

    Public Function SaveFiscalYear(FiscalYear As FiscalYear) As Integer Implements IFinanceDataService.SaveFiscalYear
        Return Table(Of FiscalYear).Save(FiscalYear)
    End Function

    ' b2: caseload allocations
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

    ' --- b8 ---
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
    ' b6: food-benefit and M-O operations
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

End Class
