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

        Public Function GetCaseloadLocalAgencies(FiscalYearID As Integer) As List(Of Model.CaseloadLocalAgency) Implements Model.IFinanceDataService.GetCaseloadLocalAgencies
            Return Service.GetCaseloadLocalAgencies(FiscalYearID)
        End Function

        Public Function SaveCaseloadLocalAgencies(Caseloads As List(Of Model.CaseloadLocalAgency)) As List(Of Integer) Implements Model.IFinanceDataService.SaveCaseloadLocalAgencies
            Return Service.SaveCaseloadLocalAgencies(Caseloads)
        End Function

        Public Function GetCaseloadClinics(FiscalYearID As Integer) As List(Of Model.CaseloadClinic) Implements Model.IFinanceDataService.GetCaseloadClinics
            Return Service.GetCaseloadClinics(FiscalYearID)
        End Function

        Public Function SaveCaseloadClinics(Caseloads As List(Of Model.CaseloadClinic)) As List(Of Integer) Implements Model.IFinanceDataService.SaveCaseloadClinics
            Return Service.SaveCaseloadClinics(Caseloads)
        End Function

        Public Function SaveCaseloadTrialLocalAgencies(Caseloads As List(Of Model.CaseloadTrialLocalAgency)) As List(Of Integer) Implements Model.IFinanceDataService.SaveCaseloadTrialLocalAgencies
            Return Service.SaveCaseloadTrialLocalAgencies(Caseloads)
        End Function

        Public Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of Model.CaseloadTrialStateAgency) Implements Model.IFinanceDataService.GetCaseloadTrialStateAgencies
            Return Service.GetCaseloadTrialStateAgencies(FiscalYearID, TrialAllocationName)
        End Function

        Public Function SaveCaseloadTrialStateAgency(Trial As Model.CaseloadTrialStateAgency) As Integer Implements Model.IFinanceDataService.SaveCaseloadTrialStateAgency
            Return Service.SaveCaseloadTrialStateAgency(Trial)
        End Function

    End Class

End Namespace
