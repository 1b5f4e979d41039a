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

    End Interface

End Namespace
