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

' b1
    Public Function GetFirstLevelDescription(IsExpense As Boolean) As LevelDescription Implements IFinanceDataService.GetFirstLevelDescription
        Return Table(Of LevelDescription).Where(Function(d) d.IsExpense = IsExpense).FirstOrDefault()
    End Function

    Public Function SaveCaseloadTrialStateAgency(Allocation As CaseloadTrialStateAgency) As Integer Implements IFinanceDataService.SaveCaseloadTrialStateAgency
        Return Table(Of CaseloadTrialStateAgency).Save(Allocation)
    End Function

    Public Function GetCaseloadTrialStateAgency(StateAgencyID As Integer, FiscalYearID As Integer, AllocationName As String) As CaseloadTrialStateAgency Implements IFinanceDataService.GetCaseloadTrialStateAgency
        Return Table(Of CaseloadTrialStateAgency).Where(Function(t) t.StateAgencyID = StateAgencyID AndAlso t.FiscalYearID = FiscalYearID AndAlso
                                                        String.Equals(t.TrialAllocationName, AllocationName, StringComparison.OrdinalIgnoreCase)).LastOrDefault()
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

End Class
