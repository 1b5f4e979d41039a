Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload trial allocation record, as the view models read it.
    ''' </summary>
    Public Class CaseloadTrialAllocation
        Inherits ModelBase

        Public Property IsStateAllocation As Boolean
        Public Property LocalAgencyID As Integer
        Public Property StateAgencyID As Integer
        Public Property TrialAllocationName As String

        ''' <summary>
        ''' Asks the finance data service for that state agency's trial allocations and returns the
        ''' list as it comes back. Nothing is filtered, ordered or cached here, so each call goes
        ''' back to the service.
        ''' </summary>
        Public Shared Function GetAllTrialAllocations(StateAgencyID As Integer) As List(Of CaseloadTrialAllocation)
            Return DataServicesFactory.GetFinanceDataService().GetCaseloadTrialAllocations(StateAgencyID)
        End Function

    End Class

End Namespace
