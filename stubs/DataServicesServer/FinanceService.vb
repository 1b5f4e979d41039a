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

    Public Function GetCaseloadLocalAgencies(FiscalYearID As Integer) As List(Of CaseloadLocalAgency) Implements IFinanceDataService.GetCaseloadLocalAgencies
        Return Table(Of CaseloadLocalAgency).Where(Function(c) c.FiscalYearID = FiscalYearID)
    End Function

    Public Function SaveCaseloadLocalAgencies(Caseloads As List(Of CaseloadLocalAgency)) As List(Of Integer) Implements IFinanceDataService.SaveCaseloadLocalAgencies
        Return Caseloads.Select(Function(c) Table(Of CaseloadLocalAgency).Save(c)).ToList()
    End Function

    Public Function GetCaseloadClinics(FiscalYearID As Integer) As List(Of CaseloadClinic) Implements IFinanceDataService.GetCaseloadClinics
        Return Table(Of CaseloadClinic).Where(Function(c) c.FiscalYearID = FiscalYearID)
    End Function

    Public Function SaveCaseloadClinics(Caseloads As List(Of CaseloadClinic)) As List(Of Integer) Implements IFinanceDataService.SaveCaseloadClinics
        Return Caseloads.Select(Function(c) Table(Of CaseloadClinic).Save(c)).ToList()
    End Function

    Public Function SaveCaseloadTrialLocalAgencies(Caseloads As List(Of CaseloadTrialLocalAgency)) As List(Of Integer) Implements IFinanceDataService.SaveCaseloadTrialLocalAgencies
        Return Caseloads.Select(Function(c) Table(Of CaseloadTrialLocalAgency).Save(c)).ToList()
    End Function

    Public Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadTrialStateAgency) Implements IFinanceDataService.GetCaseloadTrialStateAgencies
        Return Table(Of CaseloadTrialStateAgency).Where(Function(t) t.FiscalYearID = FiscalYearID AndAlso String.Equals(t.TrialAllocationName, TrialAllocationName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function SaveCaseloadTrialStateAgency(Trial As CaseloadTrialStateAgency) As Integer Implements IFinanceDataService.SaveCaseloadTrialStateAgency
        Return Table(Of CaseloadTrialStateAgency).Save(Trial)
    End Function

End Class
