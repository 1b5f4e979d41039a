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

    ' b4: funds and grants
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

    ' b4: FNS-798 reports
    Public Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of FNS798Report) Implements IFinanceDataService.GetFNS798ReportByParticipationMonthID
        Return Table(Of FNS798Report).Where(Function(r) r.ParticipationMonthID = ParticipationMonthID)
    End Function

    Public Function SaveFNS798Report(Report As FNS798Report, Content As Byte()) As Integer Implements IFinanceDataService.SaveFNS798Report
        Dim id = Table(Of FNS798Report).Save(Report)
        If Report.Filename IsNot Nothing AndAlso Content IsNot Nothing Then Fns798Reports(Tuple.Create(Report.ParticipationMonthID, Report.Filename)) = Content
        Return id
    End Function

End Class
