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

    ''' <summary>
    ''' The chart row (Nothing passes) with its level codes as stored (those it was saved with when they are not), as every
    ''' read of a chart row joins them; its key (LevelInfoString) the model builds from them.
    ''' </summary>
    Private Shared Function WithLevels(Info As LevelInfo) As LevelInfo
        If Info Is Nothing Then Return Nothing
        Info.Level1 = If(Table(Of Level1).Find(Info.Level1ID.GetValueOrDefault()), Info.Level1)
        Info.Level2 = If(Table(Of Level2).Find(Info.Level2ID.GetValueOrDefault()), Info.Level2)
        Info.Level3 = If(Table(Of Level3).Find(Info.Level3ID.GetValueOrDefault()), Info.Level3)
        Info.Level4 = If(Table(Of Level4).Find(Info.Level4ID.GetValueOrDefault()), Info.Level4)
        Return Info
    End Function

    Public Function GetLevelInfoByID(ID As Integer) As LevelInfo Implements IFinanceDataService.GetLevelInfoByID
        Return WithLevels(Table(Of LevelInfo).Find(ID))
    End Function

    Public Function GetLevelInfos(FiscalYearID As Integer) As List(Of LevelInfo) Implements IFinanceDataService.GetLevelInfos
        Return Table(Of LevelInfo).Where(Function(l) l.FiscalYearID = FiscalYearID).Select(AddressOf WithLevels).ToList()
    End Function

    Public Function GetCurrentStateLevelInfos() As List(Of LevelInfo) Implements IFinanceDataService.GetCurrentStateLevelInfos
        Dim years = Table(Of FiscalYear).Where(Function(y) y.YearTypeID = YearTypeEnum.SFY AndAlso y.StartDate <= Date.Today AndAlso Date.Today <= y.EndDate).Select(Function(y) y.ID).ToList()
        Return Table(Of LevelInfo).Where(Function(l) years.Contains(l.FiscalYearID)).Select(AddressOf WithLevels).ToList()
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
        rows.ForEach(Sub(t) t.Levelinfo = WithLevels(Table(Of LevelInfo).Find(t.LevelInfoID)))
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

    ' Food-benefit and M-O operations
    Public Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As MonthEndClose Implements IFinanceDataService.GetMonthEndCloseByParticipationMonth
        ' The state agency's close of the month (ID); a month not closed yet gets a new, unsaved one.
        Return If(Table(Of MonthEndClose).Where(Function(c) c.ParticipationMonthID = ID AndAlso c.StateAgencyID = StateAgencyID).LastOrDefault(),
                  New MonthEndClose With {.ParticipationMonthID = ID, .StateAgencyID = StateAgencyID, .ParticipationMonth = Table(Of ParticipationMonth).Find(ID)})
    End Function

    Public Function GetFoodBenefitDetails(Month As ParticipationMonth, StateAgencyID As Integer) As List(Of List(Of CatHelper)) Implements IFinanceDataService.GetFoodBenefitDetails
        ' The food instruments of the state agency's month, issued, voided and redeemed (paid), each summed by food category.
        Dim instruments = FoodService.MonthInstruments(Month.ID, StateAgencyID)
        Return {instruments, instruments.Where(AddressOf FoodService.IsVoided), instruments.Where(Function(f) f.PaidAmount.GetValueOrDefault() <> 0)}.
            Select(AddressOf SummarizeByCategory).ToList()
    End Function

    ''' <summary>
    ''' The instruments' foods by food category and subcategory: CatQuantity counts the instruments whose first food is of
    ''' the category (each instrument in one category, so the categories add up to the instruments, as the close saves
    ''' them), DecimalCatQuantity sums the quantities.
    ''' </summary>
    Private Shared Function SummarizeByCategory(Instruments As IEnumerable(Of FoodInstrument)) As List(Of CatHelper)
        Dim lines = Instruments.SelectMany(Function(f) f.FoodInstrumentDetails.Select(Function(d) New With {.Instrument = f.ID, .Subcategory = If(d.FoodSubcategory, Table(Of FoodSubcategory).Find(d.FoodSubcategoryID)), d.Quantity})).
            Where(Function(l) l.Subcategory IsNot Nothing).ToList()
        Dim firstCategory = lines.GroupBy(Function(l) l.Instrument).ToDictionary(Function(i) i.Key, Function(i) i.First().Subcategory.FoodCategoryID)
        Return lines.GroupBy(Function(l) l.Subcategory.FoodCategoryID).Select(Function(c) New CatHelper With {
            .CategoryName = Table(Of FoodCategory).Find(c.Key)?.Description, .CatQuantity = c.Select(Function(l) l.Instrument).Distinct().Count(Function(i) firstCategory(i) = c.Key),
            .DecimalCatQuantity = c.Sum(Function(l) l.Quantity), .DisplayOfCatQuantity = c.Sum(Function(l) l.Quantity).ToString(),
            .SubCats = c.GroupBy(Function(l) l.Subcategory.ID).Select(Function(s) New SubcatHelper With {.FoodSubCategory = s.First().Subcategory, .DisplayOfSubCatQuantity = s.Sum(Function(l) l.Quantity).ToString()}).ToList()}).ToList()
    End Function

    Public Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose Implements IFinanceDataService.GetLastClosedMonth
        ' The state agency's closed (not reopened) month that starts last; Nothing while none is closed.
        Return GetAllClosedMonths(GetStateAgencyID).OrderBy(Function(c) MonthStart(c.ParticipationMonthID)).LastOrDefault()
    End Function

    Public Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose) Implements IFinanceDataService.GetAllClosedMonths
        ' The months the state agency closed (not reopened, not a pre-closure estimate), in month order.
        Return Table(Of MonthEndClose).Where(Function(c) c.StateAgencyID = GetStateAgencyID AndAlso Not c.IsMonthReopen AndAlso Not c.IsPreClosureEstimate).
            OrderBy(Function(c) If(Table(Of ParticipationMonth).Find(c.ParticipationMonthID)?.StartDate, Date.MinValue)).ToList()
    End Function

    Public Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer) Implements IFinanceDataService.GetClosedParticipationMonthIDs
        Return GetAllClosedMonths(StateAgencyID).Select(Function(c) c.ParticipationMonthID).Distinct().ToList()
    End Function

    Public Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As List(Of MedicaidBillingDetail) Implements IFinanceDataService.GetPage
        Return SortedMedicaidBillingDetails(SortFields, Filter).Skip(StartRecord).Take(RecordCount).ToList()
    End Function

    Public Function GetRecordCount(Filter As MedicaidBillingDetailFilter) As Integer Implements IFinanceDataService.GetRecordCount
        Return FilteredMedicaidBillingDetails(Filter).Count
    End Function

    ''' <summary>The billing detail rows that pass the filter: each field given (not Nothing, 0 or empty) must match; the statuses by their lookup ID.</summary>
    Private Shared Function FilteredMedicaidBillingDetails(Filter As MedicaidBillingDetailFilter) As List(Of MedicaidBillingDetail)
        If Filter Is Nothing Then Return Table(Of MedicaidBillingDetail).All()
        Return Table(Of MedicaidBillingDetail).Where(Function(d) (Filter.StateAgencyID = 0 OrElse d.StateAgencyID = Filter.StateAgencyID) AndAlso
            (Filter.Statuses Is Nothing OrElse Filter.Statuses.Count = 0 OrElse Filter.Statuses.Any(Function(st) CInt(st) = d.ctMedicaidBillingDetailStatusID)) AndAlso
            (Not Filter.lkThirdPartyBillingParty.HasValue OrElse Filter.lkThirdPartyBillingParty.Value = 0 OrElse d.ThirdPartyBillingPartyID = Filter.lkThirdPartyBillingParty.Value) AndAlso
            (Not Filter.BillingFileID.HasValue OrElse Filter.BillingFileID.Value = 0 OrElse d.MedicaidBillingFileID = Filter.BillingFileID.Value) AndAlso
            (Not Filter.IndividualID.HasValue OrElse Filter.IndividualID.Value = 0 OrElse d.IndividualID = Filter.IndividualID.Value) AndAlso
            (String.IsNullOrEmpty(Filter.ResponseCode) OrElse String.Equals(d.MedicaidResponseCode, Filter.ResponseCode, StringComparison.OrdinalIgnoreCase)))
    End Function

    ''' <summary>The filtered rows, ordered by the sort fields (by ID when there are none).</summary>
    Private Shared Function SortedMedicaidBillingDetails(SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As List(Of MedicaidBillingDetail)
        Return SortedBy(FilteredMedicaidBillingDetails(Filter), SortFields)
    End Function

    Public Function GetPreviews(PageSize As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As Dictionary(Of Integer, String) Implements IFinanceDataService.GetPreviews
        ' Page number (from 1) to the names of its first and last rows.
        Dim rows = SortedMedicaidBillingDetails(SortFields, Filter)
        Dim previews As New Dictionary(Of Integer, String)
        If PageSize <= 0 Then Return previews
        For start As Integer = 0 To rows.Count - 1 Step PageSize
            Dim page = rows.Skip(start).Take(PageSize).ToList()
            previews.Add(start \ PageSize + 1, page.First().IndividualName & " - " & page.Last().IndividualName)
        Next
        Return previews
    End Function

    Public Function SaveStatuses(UpdatedDetails As Dictionary(Of Integer, Lookup.MedicaidBillingDetailStatus.Status)) As Integer Implements IFinanceDataService.SaveStatuses
        ' Each saved billing row of the dictionary takes its new status; returns how many were updated.
        Dim updated = 0
        For Each change In UpdatedDetails
            Dim detail = Table(Of MedicaidBillingDetail).Find(change.Key)
            If detail Is Nothing Then Continue For
            detail.ctMedicaidBillingDetailStatusID = CInt(change.Value)
            detail.Status = change.Value.ToString()
            detail.OriginalStatus = detail.Status
            Table(Of MedicaidBillingDetail).Save(detail)
            updated += 1
        Next
        Return updated
    End Function

    Public Function GetFileDates() As Dictionary(Of Integer, Date) Implements IFinanceDataService.GetFileDates
        Return Table(Of MedicaidBillingFile).All().ToDictionary(Function(f) f.ID, Function(f) f.FileDate)
    End Function

    Public Function GetByID(ID As Integer) As MedicaidBillingFile Implements IFinanceDataService.GetByID
        Return Table(Of MedicaidBillingFile).Find(ID)
    End Function

    Public Function GetFiltered(Filter As MedicaidBillingFileFilter) As List(Of MedicaidBillingFile) Implements IFinanceDataService.GetFiltered
        Return Table(Of MedicaidBillingFile).Where(Function(f) (Filter.StateAgencyID = 0 OrElse f.StateAgencyID = Filter.StateAgencyID) AndAlso
            (Not Filter.StartDate.HasValue OrElse f.FileDate.Date >= Filter.StartDate.Value.Date) AndAlso (Not Filter.EndDate.HasValue OrElse f.FileDate.Date <= Filter.EndDate.Value.Date) AndAlso
            (Filter.lkThirdPartyBillingPartyID = 0 OrElse f.ThirdPartyBillingPartyID = Filter.lkThirdPartyBillingPartyID) AndAlso
            (Filter.Status = MedicaidBillingFile.ResolutionStatus.NotSet OrElse f.ResolutionStatusID = CInt(Filter.Status)))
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

    ''' <summary>The conversions of the fiscal year and state agency, each with the transaction it converted into.</summary>
    Public Function GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID As Integer, StateAgencyID As Integer) As List(Of FundConversion) Implements IFinanceDataService.GetFundConversionsByFiscalYearAndStateAgency
        Dim conversions = Table(Of FundConversion).Where(Function(c) c.FiscalYearID = FiscalYearID AndAlso c.StateAgencyID = StateAgencyID)
        For Each c In conversions
            c.ToStateAccountingTransaction = Table(Of StateAccountingTransaction).Find(c.ToStateAccountingTransactionID)
        Next
        Return conversions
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
    Public Function GetFundAllocationDetails(FundID As Integer, FiscalYearID As Integer, Version As Integer, LocalAgencyID As Integer?, StateAgencyID As Integer?) As List(Of FundAllocationDetailSearchResult) Implements IFinanceDataService.GetFundAllocationDetails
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
                Let l = Table(Of LocalAgency).Find(d.LocalAgencyID) Where Not StateAgencyID.HasValue OrElse (l IsNot Nothing AndAlso l.StateAgencyID = StateAgencyID.Value)
                Select audit(New FundAllocationDetailSearchResult With {.Name = l?.DisplayName, .AllocationAmount = d.AllocationAmount, .CalculatedAllocationAmount = d.CalculatedAllocationAmount})).ToList()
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

    Public Function ReadRebateInvoiceDetailFile(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements IFinanceDataService.ReadRebateInvoiceDetailFile
        Dim detail As String = Path.Combine(If(ConfigurationManager.AppSettings("RebateInvoiceDirectory"), ""), Path.GetFileName(FileName))
        If Not File.Exists(detail) Then
            ErrorDescription = "Rebate invoice detail file not found: " & FileName
            Return False
        End If
        FileStream = File.ReadAllText(detail)
        Return True
    End Function

    Public Function GetCaseloadAlgorithmPlaceholderCounts(AlgorithmID As Integer) As List(Of Integer) Implements IFinanceDataService.GetCaseloadAlgorithmPlaceholderCounts
        Dim placeholders = PlaceholderItems(AlgorithmID)
        Return New List(Of Integer) From {placeholders.Where(Function(i) Not i.IsClinicPlaceholder).Count(), placeholders.Where(Function(i) i.IsClinicPlaceholder).Count()}
    End Function

    Public Function ExecuteCaseloadAlgorithm(AlgorithmID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As Decimal Implements IFinanceDataService.ExecuteCaseloadAlgorithm
        ' Each placeholder stands for the saved caseload amount of the fiscal year: the local agency's
        ' (LocalAgencyID given) or the clinic's (ClinicID given).
        Dim value As Decimal
        If LocalAgencyID.HasValue Then
            value = Table(Of CaseloadLocalAgency).Where(Function(c) c.LocalAgencyID = LocalAgencyID.Value AndAlso c.FiscalYearID = FiscalYearID).Sum(Function(c) c.CaseloadAmount)
        Else
            value = Table(Of CaseloadClinic).Where(Function(c) c.ClinicID = ClinicID.GetValueOrDefault() AndAlso c.FiscalYearID = FiscalYearID).Sum(Function(c) c.CaseloadAmount)
        End If
        Dim algorithm = Table(Of Algorithm).Find(AlgorithmID)
        If algorithm Is Nothing OrElse algorithm.AlgorithmStack Is Nothing OrElse algorithm.AlgorithmStack.Count = 0 Then Throw New FaultException("No formula is saved for algorithm " & AlgorithmID & ".")
        Return New FormulaEvaluator(algorithm.AlgorithmStack.OrderBy(Function(i) i.StackOrder).ToList(), value).Evaluate()
    End Function

    Public Function GetForecastMonthlyProjections(ForecastModelID As Integer, StartDate As Date, EndDate As Date) As List(Of Projection) Implements IFinanceDataService.GetForecastMonthlyProjections
        Dim model = Table(Of ForecastModel).Find(ForecastModelID)
        Dim months = Table(Of ParticipationMonth).Where(Function(m) m.EndDate.Date >= StartDate.Date AndAlso m.StartDate.Date <= EndDate.Date).OrderBy(Function(m) m.StartDate).ToList()
        Return months.Select(Function(m) ForecastProjection(model, m)).ToList()
    End Function

    Public Function GetForecastProjectedRebateAmount(ForecastModelID As Integer, ParticipationMonthID As Integer) As Decimal Implements IFinanceDataService.GetForecastProjectedRebateAmount
        Return ForecastProjection(Table(Of ForecastModel).Find(ForecastModelID), Table(Of ParticipationMonth).Find(ParticipationMonthID)).Projected.Rebates
    End Function

    Public Function GetForecastFoodExpenditure(ForecastModelID As Integer, ParticipationMonthID As Integer) As Decimal Implements IFinanceDataService.GetForecastFoodExpenditure
        Return ForecastProjection(Table(Of ForecastModel).Find(ForecastModelID), Table(Of ParticipationMonth).Find(ParticipationMonthID)).Projected.FoodExpenditures
    End Function

    Public Function GetEstimatedRebateInvoicePaymentDayOfMonth() As Integer Implements IFinanceDataService.GetEstimatedRebateInvoicePaymentDayOfMonth
        ' The day of the month on which most paid rebate invoices were paid (the earlier day on a tie);
        ' 0 (no day) while no invoice is paid.
        Dim paidDays = Table(Of RebateInvoice).Where(Function(i) i.StateAccountingPreTransactionID.HasValue).
            Select(Function(i) Table(Of StateAccountingPreTransaction).Find(i.StateAccountingPreTransactionID.Value)).
            Where(Function(t) t IsNot Nothing).Select(Function(t) t.StartDate.Day).ToList()
        If paidDays.Count = 0 Then Return 0
        Return paidDays.GroupBy(Function(d) d).OrderByDescending(Function(g) g.Count()).ThenBy(Function(g) g.Key).First().Key
    End Function

    Public Function SaveStateAgencyInvoiceAdjustment(Adjustment As StateAgencyInvoiceAdjustment) As Integer Implements IFinanceDataService.SaveStateAgencyInvoiceAdjustment
        Return Table(Of StateAgencyInvoiceAdjustment).Save(Adjustment)
    End Function

    Public Function GetStateAgencyInvoiceAdjustments(StateAgencyInvoiceID As Integer) As List(Of StateAgencyInvoiceAdjustment) Implements IFinanceDataService.GetStateAgencyInvoiceAdjustments
        Return Table(Of StateAgencyInvoiceAdjustment).Where(Function(a) a.StateAgencyInvoiceID = StateAgencyInvoiceID)
    End Function

    Public Function GetNSACostForLocalAgencies(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As List(Of Tuple(Of Integer, Integer, Decimal)) Implements IFinanceDataService.GetNSACostForLocalAgencies
        Dim period = NSAPeriod(CurrentMonthToDate, FiscalYearID, ReportingMonth, ShowForAllMonths)
        Return NSAExpenditures(period, LocalAgencyID).
            GroupBy(Function(t) Tuple.Create(t.LocalAgencyID.Value, t.TransactionDateTime.Month)).
            OrderBy(Function(g) g.Key.Item1).ThenBy(Function(g) g.Key.Item2).
            Select(Function(g) Tuple.Create(g.Key.Item1, g.Key.Item2, g.Sum(Function(t) t.TransactionAmount))).ToList()
    End Function

    Public Function GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As Tuple(Of Decimal, Decimal, Decimal) Implements IFinanceDataService.GetNSACostByLocalAgencyReportingPeriod
        Dim period = NSAPeriod(CurrentMonthToDate, FiscalYearID, ReportingMonth, ShowForAllMonths)
        Dim agency = Table(Of LocalAgency).Find(LocalAgencyID)
        Dim stateAgencyIDs = Table(Of LocalAgency).Where(Function(l) agency Is Nothing OrElse l.StateAgencyID = agency.StateAgencyID).Select(Function(l) l.ID).ToList()
        Dim localCost = NSAExpenditures(period, LocalAgencyID).Sum(Function(t) t.TransactionAmount)
        Dim stateCost = NSAExpenditures(period, 0).Where(Function(t) stateAgencyIDs.Contains(t.LocalAgencyID.Value)).Sum(Function(t) t.TransactionAmount)
        Dim localParticipants = ParticipationsOf(period.Item1, period.Item2, New List(Of Integer) From {LocalAgencyID}).Count
        Dim stateParticipants = ParticipationsOf(period.Item1, period.Item2, stateAgencyIDs).Count
        Return Tuple.Create(If(localParticipants = 0, 0D, localCost / localParticipants), If(stateParticipants = 0, 0D, stateCost / stateParticipants), localCost)
    End Function

    Public Function GetFundsExclude() As List(Of Fund) Implements IFinanceDataService.GetFundsExclude
        Return Table(Of Fund).Where(Function(f) f.IsExcludedFromYearEndClose)
    End Function

    Public Function DoMatchingStateFMAdminFundsExist(FederalAllocations As List(Of GrantAllocation), StateAgencyID As Integer) As Boolean Implements IFinanceDataService.DoMatchingStateFMAdminFundsExist
        ' The state (grant type 2) allocations of the agency in the same funds must reach the configured
        ' percent of the federal allocations, fiscal year by fiscal year.
        Dim configuration = Table(Of SystemConfiguration).All().FirstOrDefault()
        Dim percent = If(configuration Is Nothing, 0D, configuration.MinStateMatchingFMAdminPercent)
        Dim fundIDs = FederalAllocations.Select(Function(a) a.FundID).Distinct().ToList()
        Dim stateAllocations = Table(Of Grant).Where(Function(g) g.StateAgencyID = StateAgencyID AndAlso g.GrantTypeID = 2 AndAlso Not g.IsDeleted).
            SelectMany(Function(g) g.GrantAllocations).Where(Function(a) fundIDs.Contains(a.FundID)).ToList()
        Return FederalAllocations.GroupBy(Function(a) a.FiscalYearID).All(
            Function(g) stateAllocations.Where(Function(a) a.FiscalYearID = g.Key).Sum(Function(a) a.AllocationAmount.GetValueOrDefault()) >=
                        g.Sum(Function(a) a.AllocationAmount.GetValueOrDefault()) * percent / 100D)
    End Function

    Public Function GetUnallocatedTransactionsByFiscalYear(CategoryID As Integer, FiscalYearID As Integer) As List(Of StateAccountingUnallocatedTransaction) Implements IFinanceDataService.GetUnallocatedTransactionsByFiscalYear
        Dim year = Table(Of FiscalYear).Find(FiscalYearID)
        If year Is Nothing Then Return New List(Of StateAccountingUnallocatedTransaction)
        Return Table(Of StateAccountingPreTransaction).Where(Function(t) t.AccountingPreTransactionCategoryID.GetValueOrDefault() = CategoryID AndAlso Not t.IsAllocated AndAlso
                                                                t.StartDate.Date >= year.StartDate.Date AndAlso t.StartDate.Date <= year.EndDate.Date).
            Select(Function(t) New StateAccountingUnallocatedTransaction With {.TransactionAmount = t.Amount}).ToList()
    End Function

    Public Function CalculateAGPForTypeIIConversion(FiscalYearID As Integer, StateAgencyID As Integer) As Decimal Implements IFinanceDataService.CalculateAGPForTypeIIConversion
        ' AGP = the state agency's NSA grant allocations of the fiscal year / its participations in the
        ' fiscal year's participation months (a grant per participant-month); 0 without participations.
        Dim year = Table(Of FiscalYear).Find(FiscalYearID)
        If year Is Nothing Then Return 0D
        Dim nsaFundIDs = GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoriesEnum.NSA)
        Dim grantAmount = nsaFundIDs.Sum(Function(f) GetFundAmountByFiscalYear(StateAgencyID, f, FiscalYearID))
        Dim agencyIDs = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = StateAgencyID).Select(Function(l) l.ID).ToList()
        Dim participations = ParticipationsOf(year.StartDate, year.EndDate, agencyIDs).Count
        Return If(participations = 0, 0D, grantAmount / participations)
    End Function

    Public Function GetEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As EBCICalculationResult Implements IFinanceDataService.GetEBCICalculationResult
        Dim agencyIDs = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = StateAgencyID).Select(Function(l) l.ID).ToList()
        Dim clinicIDs = Table(Of Clinic).Where(Function(c) agencyIDs.Contains(c.LocalAgencyID)).Select(Function(c) c.ID).ToList()
        Dim paid = Table(Of FoodInstrument).Where(Function(f) f.ClinicID.HasValue AndAlso clinicIDs.Contains(f.ClinicID.Value) AndAlso f.PaidDate.HasValue AndAlso f.PaidDate.Value.Date >= StartDate.Date AndAlso f.PaidDate.Value.Date <= EndDate.Date)
        Dim breakdown = paid.GroupBy(Function(f) f.ParticipationMonthID).Select(Function(g)
                                                                                  Dim month = Table(Of ParticipationMonth).Find(g.Key)
                                                                                  Return New FoodInstrumentCostByMonth With {.MonthStartDate = If(month Is Nothing, Date.MinValue, month.StartDate), .FoodCost = g.Sum(Function(f) f.PaidAmount.GetValueOrDefault())}
                                                                              End Function).ToList()
        Return New EBCICalculationResult With {.RedeemedFoodCost = paid.Sum(Function(f) f.PaidAmount.GetValueOrDefault()), .FoodInstrumentCount = paid.Count,
                                               .RebatesInvoiceCost = Table(Of RebateInvoice).Where(Function(r) Not r.IsEBT.GetValueOrDefault() AndAlso r.DateGenerated.Date >= StartDate.Date AndAlso r.DateGenerated.Date <= EndDate.Date).Sum(Function(r) r.NetInvoiceAmount),
                                               .MonthlyFoodBreakdown = breakdown}
    End Function

    Public Function GetEBTEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As EBCICalculationResult Implements IFinanceDataService.GetEBTEBCICalculationResult
        Dim paid = Table(Of EBTRedemptionTransaction).Where(Function(t) t.StateAgencyID = StateAgencyID AndAlso t.PaidDate.Date >= StartDate.Date AndAlso t.PaidDate.Date <= EndDate.Date)
        Dim breakdown = paid.GroupBy(Function(t) t.ParticipationMonthID).Select(Function(g)
                                                                                  Dim month = Table(Of ParticipationMonth).Find(g.Key)
                                                                                  Return New FoodInstrumentCostByMonth With {.MonthStartDate = If(month Is Nothing, Date.MinValue, month.StartDate), .FoodCost = g.Sum(Function(t) t.PaidAmount)}
                                                                              End Function).ToList()
        Return New EBCICalculationResult With {.EBTRedeemedFoodCost = paid.Sum(Function(t) t.PaidAmount),
                                               .HouseholdCount = paid.Where(Function(t) t.FamilyID.HasValue).Select(Function(t) t.FamilyID.Value).Distinct().Count(),
                                               .EBTCardCount = paid.Select(Function(t) t.EBTCardInventoryItemID).Distinct().Count(),
                                               .EBTRebatesInvoiceCost = Table(Of RebateInvoice).Where(Function(r) r.IsEBT.GetValueOrDefault() AndAlso r.DateGenerated.Date >= StartDate.Date AndAlso r.DateGenerated.Date <= EndDate.Date).Sum(Function(r) r.NetInvoiceAmount),
                                               .EBTMonthlyFoodBreakdown = breakdown}
    End Function

    ''' <summary>The placeholder items of the algorithm's saved formula.</summary>
    Private Shared Function PlaceholderItems(AlgorithmID As Integer) As List(Of AlgorithmStack)
        Dim algorithm = Table(Of Algorithm).Find(AlgorithmID)
        If algorithm Is Nothing OrElse algorithm.AlgorithmStack Is Nothing Then Return New List(Of AlgorithmStack)
        Return algorithm.AlgorithmStack.Where(Function(i) i.ctAlgorithmPlaceholderID.HasValue).ToList()
    End Function

    ''' <summary>The non-deleted participations of the months starting from StartDate to EndDate whose family's clinic belongs to one of the local agencies.</summary>
    Private Shared Function ParticipationsOf(StartDate As Date, EndDate As Date, LocalAgencyIDs As List(Of Integer)) As List(Of Participation)
        Dim monthIDs = Table(Of ParticipationMonth).Where(Function(m) m.StartDate.Date >= StartDate.Date AndAlso m.StartDate.Date <= EndDate.Date).Select(Function(m) m.ID).ToList()
        Return Table(Of Participation).Where(Function(p) Not p.IsDeleted AndAlso monthIDs.Contains(p.ParticipationMonthID) AndAlso LocalAgencyIDs.Contains(LocalAgencyOfIndividual(p.IndividualID)))
    End Function

    ''' <summary>The local agency of the individual's family's clinic; 0 when there is none.</summary>
    Private Shared Function LocalAgencyOfIndividual(IndividualID As Integer) As Integer
        Dim person = Table(Of Individual).Find(IndividualID)
        Dim family = If(person Is Nothing, Nothing, Table(Of Family).Find(person.FamilyID))
        Dim clinic = If(family Is Nothing, Nothing, Table(Of Clinic).Find(family.ClinicID))
        Return If(clinic Is Nothing, 0, clinic.LocalAgencyID)
    End Function

    ''' <summary>
    ''' The NSA report period: the current month to date; else the reporting month (1 to 12) of the fiscal
    ''' year; else (all months, or no month chosen) the whole fiscal year (every date without one).
    ''' </summary>
    Private Shared Function NSAPeriod(CurrentMonthToDate As Boolean, FiscalYearID As Integer, ReportingMonth As Integer, ShowForAllMonths As Boolean) As Tuple(Of Date, Date)
        If CurrentMonthToDate Then Return Tuple.Create(New Date(Date.Today.Year, Date.Today.Month, 1), Date.Today)
        Dim year = Table(Of FiscalYear).Find(FiscalYearID)
        If year Is Nothing Then Return Tuple.Create(Date.MinValue, Date.MaxValue.Date)
        Dim first = year.StartDate.Date
        Dim last = year.EndDate.Date
        If ShowForAllMonths OrElse ReportingMonth < 1 OrElse ReportingMonth > 12 Then Return Tuple.Create(first, last)
        Dim monthStart = New Date(first.Year, first.Month, 1)
        While monthStart <= last AndAlso monthStart.Month <> ReportingMonth
            monthStart = monthStart.AddMonths(1)
        End While
        Dim monthEnd = monthStart.AddMonths(1).AddDays(-1)
        Return Tuple.Create(If(monthStart < first, first, monthStart), If(monthEnd > last, last, monthEnd))
    End Function

    ''' <summary>The NSA expenditures (transactions under an NSA expense/revenue category code) of the local agency (every local agency when 0) in the period.</summary>
    Private Shared Function NSAExpenditures(Period As Tuple(Of Date, Date), LocalAgencyID As Integer) As List(Of StateAccountingTransaction)
        Dim nsaCodes = Table(Of LevelInfo).Where(Function(l) l.ExpenseRevenueCategoryID = ExpenseRevenueCategoriesEnum.NSA).Select(Function(l) l.ID).ToList()
        Return Table(Of StateAccountingTransaction).Where(Function(t) t.LocalAgencyID.HasValue AndAlso (LocalAgencyID = 0 OrElse t.LocalAgencyID.Value = LocalAgencyID) AndAlso
                                                              nsaCodes.Contains(t.LevelInfoID) AndAlso t.TransactionDateTime.Date >= Period.Item1 AndAlso t.TransactionDateTime.Date <= Period.Item2)
    End Function

    ''' <summary>
    ''' The forecast model's figures for the month. Current: the saved participations, paid food
    ''' instruments (food expenditures) of the model's state agency and the rebate invoices of the
    ''' month's redemptions. Projected: the saved caseload of the local agencies for the fiscal year
    ''' holding the month, as participants, at the current food expenditure and rebate per participant.
    ''' </summary>
    Private Shared Function ForecastProjection(Model As ForecastModel, Month As ParticipationMonth) As Projection
        If Model Is Nothing Then Throw New FaultException("No such forecast model is saved.")
        If Month Is Nothing Then Throw New FaultException("No such participation month is saved.")
        Dim agencyIDs = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = Model.StateAgencyID).Select(Function(l) l.ID).ToList()
        Dim clinicIDs = Table(Of Clinic).Where(Function(c) agencyIDs.Contains(c.LocalAgencyID)).Select(Function(c) c.ID).ToList()
        Dim participants = ParticipationsOf(Month.StartDate, Month.StartDate, agencyIDs).Count
        Dim expenditures = Table(Of FoodInstrument).Where(Function(f) f.ParticipationMonthID = Month.ID AndAlso f.ClinicID.HasValue AndAlso clinicIDs.Contains(f.ClinicID.Value)).Sum(Function(f) f.PaidAmount)
        Dim rebates = Table(Of RebateInvoice).Where(Function(i) i.LastRedemptionDate.Date >= Month.StartDate.Date AndAlso i.LastRedemptionDate.Date <= Month.EndDate.Date).Sum(Function(i) i.NetInvoiceAmount)
        Dim expenditurePer = If(participants = 0, 0D, expenditures / participants)
        Dim rebatePer = If(participants = 0, 0D, rebates / participants)
        Dim current = ProjectionFigures(participants, expenditurePer, rebatePer)
        Dim caseload = Table(Of CaseloadLocalAgency).Where(Function(c) agencyIDs.Contains(c.LocalAgencyID) AndAlso InFiscalYear(c.FiscalYearID, Month.StartDate)).Sum(Function(c) c.CaseloadAmount)
        Dim projected = ProjectionFigures(CInt(caseload), expenditurePer, rebatePer)
        Return New Projection With {.ParticipationMonth = Month, .MonthDescription = Month.Description, .Current = current, .Projected = projected,
                                    .IsMonthClosed = Table(Of MonthEndClose).Where(Function(c) c.ParticipationMonthID = Month.ID AndAlso c.StateAgencyID = Model.StateAgencyID AndAlso Not c.IsMonthReopen).Any(),
                                    .AdditionalParticipants = projected.NumberOfParticipants - current.NumberOfParticipants,
                                    .Variation = projected.SpendingLevel - current.SpendingLevel}
    End Function

    Private Shared Function InFiscalYear(FiscalYearID As Integer, Day As Date) As Boolean
        Dim year = Table(Of FiscalYear).Find(FiscalYearID)
        Return year IsNot Nothing AndAlso year.StartDate.Date <= Day.Date AndAlso year.EndDate.Date >= Day.Date
    End Function

    Private Shared Function ProjectionFigures(Participants As Integer, ExpenditurePerParticipant As Decimal, RebatePerParticipant As Decimal) As ProjectionDetail
        Dim expenditures = Participants * ExpenditurePerParticipant
        Dim rebates = Participants * RebatePerParticipant
        Return New ProjectionDetail With {.NumberOfParticipants = Participants, .FoodExpenditures = expenditures, .Rebates = rebates, .FoodCost = expenditures - rebates,
                                          .CostPerParticipant = ExpenditurePerParticipant - RebatePerParticipant, .SpendingLevel = expenditures - rebates}
    End Function

    Public Function SaveFederalFinancialReportSF425(Report As FederalFinancialReportSF425, Content As Byte(), IsAttachment As Boolean) As Integer Implements IFinanceDataService.SaveFederalFinancialReportSF425
        Dim id = Table(Of FederalFinancialReportSF425).Save(Report)
        If Content IsNot Nothing Then SF425Reports(Tuple.Create(id, IsAttachment)) = Content
        Return id
    End Function

    Public Function GetFNS798ReportsByFileName(FileName As String) As List(Of FNS798Report) Implements IFinanceDataService.GetFNS798ReportsByFileName
        Return Table(Of FNS798Report).Where(Function(r) String.Equals(r.Filename, FileName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The start of the participation month (Date.MinValue when it is not saved).</summary>
    Private Shared Function MonthStart(ParticipationMonthID As Integer) As Date
        Dim month = Table(Of ParticipationMonth).Find(ParticipationMonthID)
        Return If(month Is Nothing, Date.MinValue, month.StartDate)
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
                cans = Table(Of FoodInstrument).Where(Function(f) f.PaidAmount.GetValueOrDefault() <> 0D AndAlso inPeriod(f.PaidDate) AndAlso f.FoodInstrumentDetails IsNot Nothing).
                    SelectMany(Function(f) f.FoodInstrumentDetails.Where(Function(x) x.FoodSubcategoryID = d.FoodSubcategoryID).Select(Function(x) PaidCans(f, x))).Sum()
            End If
            result.Add(New RebateInvoicePurchaseDetail With {.UPCID = d.UPCID, .FoodSubcategoryID = d.FoodSubcategoryID, .EffectiveDate = d.EffectiveStartDate,
                                                             .RebateAmount = d.RebateAmount, .FormulaCans = cans, .AlgorithmID = If(d.AlgorithmID = 0, CType(Nothing, Integer?), d.AlgorithmID)})
        Next
        Return result
    End Function

    ''' <summary>
    ''' The cans of a paid instrument's line: formula, issued in fluid ounces, in cans of its subcategory for the
    ''' instrument's first use and issue dates, as the model shows a formula's quantity (GetQuantityStringbyCategoryCode);
    ''' other foods as issued.
    ''' </summary>
    Private Shared Function PaidCans(Instrument As FoodInstrument, Line As FoodInstrumentDetail) As Decimal
        Dim subcategory = If(Line.FoodSubcategory, Table(Of FoodSubcategory).Find(Line.FoodSubcategoryID))
        If subcategory Is Nothing OrElse Not subcategory.IsFormula Then Return Line.Quantity
        Return subcategory.ConvertToCans(Line.Quantity, Instrument.FirstUseDate.GetValueOrDefault(), Instrument.IssuedDate.GetValueOrDefault())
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
