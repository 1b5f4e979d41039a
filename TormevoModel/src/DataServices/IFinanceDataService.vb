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


        ' b2: fiscal years
        <OperationContract()>
        Function GetFiscalYears() As List(Of FiscalYear)

        ''' <summary>Saves the fiscal year (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveFiscalYear(FiscalYear As FiscalYear) As Integer

        ' b2: caseload allocations
        <OperationContract()>
        Function GetCaseloadStateAgencies(FiscalYearID As Integer) As List(Of CaseloadStateAgency)

        <OperationContract()>
        Function SaveCaseloadStateAgency(Caseload As CaseloadStateAgency) As Integer

        <OperationContract()>
        Function GetCaseloadLocalAgencies(FiscalYearID As Integer) As List(Of CaseloadLocalAgency)

        ''' <summary>Saves the allocations; returns their IDs in order.</summary>
        <OperationContract()>
        Function SaveCaseloadLocalAgencies(Caseloads As List(Of CaseloadLocalAgency)) As List(Of Integer)

        <OperationContract()>
        Function GetCaseloadClinics(FiscalYearID As Integer) As List(Of CaseloadClinic)

        <OperationContract()>
        Function SaveCaseloadClinics(Caseloads As List(Of CaseloadClinic)) As List(Of Integer)

        <OperationContract()>
        Function SaveCaseloadTrialLocalAgencies(Caseloads As List(Of CaseloadTrialLocalAgency)) As List(Of Integer)

        <OperationContract()>
        Function GetCaseloadTrialStateAgencies(FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadTrialStateAgency)

        <OperationContract()>
        Function SaveCaseloadTrialStateAgency(Trial As CaseloadTrialStateAgency) As Integer

    End Interface

End Namespace
