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

        ' b1
        Public Function GetFirstLevelDescription(IsExpense As Boolean) As Model.LevelDescription Implements Model.IFinanceDataService.GetFirstLevelDescription
            Return Service.GetFirstLevelDescription(IsExpense)
        End Function

        Public Function SaveCaseloadTrialStateAgency(Allocation As Model.CaseloadTrialStateAgency) As Integer Implements Model.IFinanceDataService.SaveCaseloadTrialStateAgency
            Return Service.SaveCaseloadTrialStateAgency(Allocation)
        End Function

        Public Function GetCaseloadTrialStateAgency(StateAgencyID As Integer, FiscalYearID As Integer, AllocationName As String) As Model.CaseloadTrialStateAgency Implements Model.IFinanceDataService.GetCaseloadTrialStateAgency
            Return Service.GetCaseloadTrialStateAgency(StateAgencyID, FiscalYearID, AllocationName)
        End Function

        Public Function GetAlgorithm(ID As Integer) As Model.Algorithm Implements Model.IFinanceDataService.GetAlgorithm
            Return Service.GetAlgorithm(ID)
        End Function

        Public Function GetAlgorithmsByAlgorithmDomainID(DomainID As Integer, IncludeCustom As Boolean) As List(Of Model.Algorithm) Implements Model.IFinanceDataService.GetAlgorithmsByAlgorithmDomainID
            Return Service.GetAlgorithmsByAlgorithmDomainID(DomainID, IncludeCustom)
        End Function

        Public Function SaveAlgorithm(Algorithm As Model.Algorithm) As Integer Implements Model.IFinanceDataService.SaveAlgorithm
            Return Service.SaveAlgorithm(Algorithm)
        End Function

        Public Sub DeleteAlgorithm(ID As Integer) Implements Model.IFinanceDataService.DeleteAlgorithm
            Service.DeleteAlgorithm(ID)
        End Sub

    End Class

End Namespace
