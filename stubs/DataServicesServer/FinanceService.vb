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

    ' b4: forecast components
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

    ' b4: fund year-end closings, conversions and allocations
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

    ' b4: forecast models
    Public Function GetAllForecastModels(StateAgencyID As Integer) As List(Of ForecastModel) Implements IFinanceDataService.GetAllForecastModels
        Return Table(Of ForecastModel).Where(Function(m) m.StateAgencyID = StateAgencyID)
    End Function

    ' b4: fund allocation search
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

    ' b4: participation and cost forecast components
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

End Class
