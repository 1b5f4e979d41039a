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

    ' --- end b8 ---
End Class
