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

        ' b4: funds and grants
        Public Function GetAllFunds() As List(Of Model.Fund) Implements Model.IFinanceDataService.GetAllFunds
            Return Service.GetAllFunds()
        End Function

        Public Function GetFundByID(ID As Integer) As Model.Fund Implements Model.IFinanceDataService.GetFundByID
            Return Service.GetFundByID(ID)
        End Function

        Public Function GetFundByLevelInfoID(LevelInfoID As Integer) As Model.Fund Implements Model.IFinanceDataService.GetFundByLevelInfoID
            Return Service.GetFundByLevelInfoID(LevelInfoID)
        End Function

        Public Function GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer, FiscalYearID As Integer?, AsOf As Date?) As Integer Implements Model.IFinanceDataService.GetFundIDByExpenseRevenueCategory
            Return Service.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID, FiscalYearID, AsOf)
        End Function

        Public Function GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer) As List(Of Integer) Implements Model.IFinanceDataService.GetAllFundIDsByExpenseRevenueCategory
            Return Service.GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID)
        End Function

        Public Function GetFundBreakdownByFiscalYear(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Tuple(Of String, Decimal)) Implements Model.IFinanceDataService.GetFundBreakdownByFiscalYear
            Return Service.GetFundBreakdownByFiscalYear(FundID, FiscalYearID, StateAgencyID)
        End Function

        Public Function GetFundAmountByFiscalYear(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal Implements Model.IFinanceDataService.GetFundAmountByFiscalYear
            Return Service.GetFundAmountByFiscalYear(StateAgencyID, FundID, FiscalYearID)
        End Function

        Public Function SaveGrant(Grant As Model.Grant) As Integer Implements Model.IFinanceDataService.SaveGrant
            Return Service.SaveGrant(Grant)
        End Function

        Public Function GetAllGrants(GrantTypeID As Integer, GrantYear As Integer) As List(Of Model.Grant) Implements Model.IFinanceDataService.GetAllGrants
            Return Service.GetAllGrants(GrantTypeID, GrantYear)
        End Function

        Public Sub FinishSoftDeletionOfGrant(GrantID As Integer) Implements Model.IFinanceDataService.FinishSoftDeletionOfGrant
            Service.FinishSoftDeletionOfGrant(GrantID)
        End Sub

        ' b4: FNS-798 reports
        Public Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of Model.FNS798Report) Implements Model.IFinanceDataService.GetFNS798ReportByParticipationMonthID
            Return Service.GetFNS798ReportByParticipationMonthID(ParticipationMonthID)
        End Function

        Public Function SaveFNS798Report(Report As Model.FNS798Report, Content As Byte()) As Integer Implements Model.IFinanceDataService.SaveFNS798Report
            Return Service.SaveFNS798Report(Report, Content)
        End Function

        ' b4: forecast components
        Public Function GetAllFoodCostInflationForecastComponents() As List(Of Model.ForecastComponentFoodCostInflation) Implements Model.IFinanceDataService.GetAllFoodCostInflationForecastComponents
            Return Service.GetAllFoodCostInflationForecastComponents()
        End Function

        Public Function SaveForecastComponentFoodCostInflation(Component As Model.ForecastComponentFoodCostInflation) As Model.ForecastComponentFoodCostInflation Implements Model.IFinanceDataService.SaveForecastComponentFoodCostInflation
            Return Service.SaveForecastComponentFoodCostInflation(Component)
        End Function

        Public Function DeleteForecastComponentFoodCostInflation(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentFoodCostInflation
            Return Service.DeleteForecastComponentFoodCostInflation(ID)
        End Function

        Public Function DeleteForecastComponentFoodCategoryInflation(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentFoodCategoryInflation
            Return Service.DeleteForecastComponentFoodCategoryInflation(ID)
        End Function

        Public Function GetAllRebateContractChangeForecastComponents() As List(Of Model.ForecastComponentRebateContractChange) Implements Model.IFinanceDataService.GetAllRebateContractChangeForecastComponents
            Return Service.GetAllRebateContractChangeForecastComponents()
        End Function

        Public Function SaveForecastComponentRebateContractChange(Component As Model.ForecastComponentRebateContractChange) As Model.ForecastComponentRebateContractChange Implements Model.IFinanceDataService.SaveForecastComponentRebateContractChange
            Return Service.SaveForecastComponentRebateContractChange(Component)
        End Function

        Public Function DeleteForecastComponentRebateContractChange(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentRebateContractChange
            Return Service.DeleteForecastComponentRebateContractChange(ID)
        End Function

        Public Function GetAllWaitListForecastComponents() As List(Of Model.ForecastComponentWaitList) Implements Model.IFinanceDataService.GetAllWaitListForecastComponents
            Return Service.GetAllWaitListForecastComponents()
        End Function

        Public Function SaveForecastComponentWaitList(Component As Model.ForecastComponentWaitList) As Model.ForecastComponentWaitList Implements Model.IFinanceDataService.SaveForecastComponentWaitList
            Return Service.SaveForecastComponentWaitList(Component)
        End Function

        Public Function DeleteForecastComponentWaitList(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentWaitList
            Return Service.DeleteForecastComponentWaitList(ID)
        End Function

        Public Function SaveForecastComponentFoodBasket(Component As Model.ForecastComponentFoodBasket) As Model.ForecastComponentFoodBasket Implements Model.IFinanceDataService.SaveForecastComponentFoodBasket
            Return Service.SaveForecastComponentFoodBasket(Component)
        End Function

        Public Function GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID As Integer) As List(Of Model.ForecastComponentFoodPrescription) Implements Model.IFinanceDataService.GetForecastComponentFoodPrescriptions
            Return Service.GetForecastComponentFoodPrescriptions(ForecastComponentFoodBasketID)
        End Function

        Public Sub SaveForecastComponentFoodPrescriptions(Prescriptions As List(Of Model.ForecastComponentFoodPrescription)) Implements Model.IFinanceDataService.SaveForecastComponentFoodPrescriptions
            Service.SaveForecastComponentFoodPrescriptions(Prescriptions)
        End Sub

        ' b4: fund year-end closings, conversions and allocations
        Public Function GetFundYearsEndClose(FundID As Integer?) As List(Of Model.FundYearEndClose) Implements Model.IFinanceDataService.GetFundYearsEndClose
            Return Service.GetFundYearsEndClose(FundID)
        End Function

        Public Function SaveFundYearEndClose(Closing As Model.FundYearEndClose) As Integer Implements Model.IFinanceDataService.SaveFundYearEndClose
            Return Service.SaveFundYearEndClose(Closing)
        End Function

        Public Function GetFundConversionByID(ID As Integer) As Model.FundConversion Implements Model.IFinanceDataService.GetFundConversionByID
            Return Service.GetFundConversionByID(ID)
        End Function

        Public Function GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Model.FundConversion) Implements Model.IFinanceDataService.GetFundConversionsByFiscalYearAndStateAgency
            Return Service.GetFundConversionsByFiscalYearAndStateAgency(FiscalYearID, StateAgencyID)
        End Function

        Public Function SaveFundConversion(Conversion As Model.FundConversion) As Integer Implements Model.IFinanceDataService.SaveFundConversion
            Return Service.SaveFundConversion(Conversion)
        End Function

        Public Function SaveFundAllocation(Allocation As Model.FundAllocation) As Integer Implements Model.IFinanceDataService.SaveFundAllocation
            Return Service.SaveFundAllocation(Allocation)
        End Function

        Public Function GetFundAllocationVersions(FundID As Integer, FiscalYearID As Integer) As Dictionary(Of Integer, Date) Implements Model.IFinanceDataService.GetFundAllocationVersions
            Return Service.GetFundAllocationVersions(FundID, FiscalYearID)
        End Function

        Public Function GetLatestFundAllocation(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer?) As Model.FundAllocation Implements Model.IFinanceDataService.GetLatestFundAllocation
            Return Service.GetLatestFundAllocation(FundID, FiscalYearID, LocalAgencyID)
        End Function

        ' b4: forecast models
        Public Function GetAllForecastModels(StateAgencyID As Integer) As List(Of Model.ForecastModel) Implements Model.IFinanceDataService.GetAllForecastModels
            Return Service.GetAllForecastModels(StateAgencyID)
        End Function

        ' b4: fund allocation search
        Public Function GetFundAllocationDetails(FundID As Integer, FiscalYearID As Integer, Version As Integer, LocalAgencyID As Integer?) As List(Of Model.FundAllocationDetailSearchResult) Implements Model.IFinanceDataService.GetFundAllocationDetails
            Return Service.GetFundAllocationDetails(FundID, FiscalYearID, Version, LocalAgencyID)
        End Function

        ' b4: participation and cost forecast components
        Public Function GetAllForecastComponentParticipationTrendByMonths() As List(Of Model.ForecastComponentParticipationTrendByMonth) Implements Model.IFinanceDataService.GetAllForecastComponentParticipationTrendByMonths
            Return Service.GetAllForecastComponentParticipationTrendByMonths()
        End Function

        Public Function DeleteForecastComponentParticipationTrendByMonth(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentParticipationTrendByMonth
            Return Service.DeleteForecastComponentParticipationTrendByMonth(ID)
        End Function

        Public Function GetAllForecastComponentSeasonalityFoodCosts() As List(Of Model.ForecastComponentSeasonalityFoodCost) Implements Model.IFinanceDataService.GetAllForecastComponentSeasonalityFoodCosts
            Return Service.GetAllForecastComponentSeasonalityFoodCosts()
        End Function

        Public Function DeleteForecastComponentSeasonalityFoodCost(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentSeasonalityFoodCost
            Return Service.DeleteForecastComponentSeasonalityFoodCost(ID)
        End Function

        Public Function GetAllForecastComponentExternalFactors() As List(Of Model.ForecastComponentExternalFactor) Implements Model.IFinanceDataService.GetAllForecastComponentExternalFactors
            Return Service.GetAllForecastComponentExternalFactors()
        End Function

        Public Function DeleteForecastComponentExternalFactor(ID As Integer) As Boolean Implements Model.IFinanceDataService.DeleteForecastComponentExternalFactor
            Return Service.DeleteForecastComponentExternalFactor(ID)
        End Function

        Public Function GetAllForecastComponentParticipationGrowths() As List(Of Model.ForecastComponentParticipationGrowth) Implements Model.IFinanceDataService.GetAllForecastComponentParticipationGrowths
            Return Service.GetAllForecastComponentParticipationGrowths()
        End Function

    End Class

End Namespace
