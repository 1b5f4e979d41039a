Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload and fund allocations, invoices and the FNS-798 reports.
    ''' </summary>
    <ServiceContract()>
    Public Interface IFinanceDataService

        ''' <summary>True when the agency already has a caseload trial allocation of that name.</summary>
        <OperationContract()>
        Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean

        ''' <summary>The content of the FNS-798 report file of the participation month; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte()

        ''' <summary>The local agencies' rows of the named caseload trial allocation of the fiscal year.</summary>
        <OperationContract()>
        Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialLocalAgency)

        ''' <summary>The clinics' rows of the named caseload trial allocation of the fiscal year.</summary>
        <OperationContract()>
        Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialClinic)

        <OperationContract()>
        Function GetStateAgencyInvoiceTransactions() As List(Of StateAgencyInvoice)

        ' b1
        ''' <summary>The first chart-of-accounts level headings kept for expense (True) or revenue (False) codes.</summary>
        <OperationContract()>
        Function GetFirstLevelDescription(IsExpense As Boolean) As LevelDescription

        ''' <summary>Stores the state agency row of a caseload trial allocation; returns its ID.</summary>
        <OperationContract()>
        Function SaveCaseloadTrialStateAgency(Allocation As CaseloadTrialStateAgency) As Integer

        ''' <summary>The latest saved state agency row of the named trial; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetCaseloadTrialStateAgency(StateAgencyID As Integer, FiscalYearID As Integer, AllocationName As String) As CaseloadTrialStateAgency

        ''' <summary>The algorithm of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetAlgorithm(ID As Integer) As Algorithm

        ''' <summary>The algorithms of the domain, with its built-in (custom) calculations when IncludeCustom.</summary>
        <OperationContract()>
        Function GetAlgorithmsByAlgorithmDomainID(DomainID As Integer, IncludeCustom As Boolean) As List(Of Algorithm)

        ''' <summary>Stores the algorithm; returns its ID.</summary>
        <OperationContract()>
        Function SaveAlgorithm(Algorithm As Algorithm) As Integer

        <OperationContract()>
        Sub DeleteAlgorithm(ID As Integer)

    End Interface

End Namespace
