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

    End Class

End Namespace
