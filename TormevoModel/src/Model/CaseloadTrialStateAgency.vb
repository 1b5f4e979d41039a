Namespace Tormevo.Model

    ''' <summary>
    ''' The state agency's caseload and state funds in a named caseload trial allocation of a fiscal year.
    ''' </summary>
    Public Class CaseloadTrialStateAgency
        Inherits ModelBase

        Public Property CaseloadAmount As Integer
        Public Property CommentThreadID As Integer?
        Public Property FiscalYearID As Integer
        Public Property FundID As Integer?
        Public Property StateAgencyID As Integer
        Public Property StateAllocation As Decimal?
        Public Property TrialAllocationName As String
        Public Property Version As Integer

        Public Shared Sub Save(Allocation As CaseloadTrialStateAgency)
            Allocation.ID = DataServicesFactory.GetFinanceDataService().SaveCaseloadTrialStateAgency(Allocation)
        End Sub

        ''' <summary>
        ''' The caseload, state allocation and fund of the named trial (its latest save); 0 and
        ''' Nothing when the trial has none for that state agency and year.
        ''' </summary>
        Public Shared Function GetCaseloadAssignmentValue(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Tuple(Of Integer, Decimal?, Integer?)
            Dim trial = DataServicesFactory.GetFinanceDataService().GetCaseloadTrialStateAgency(StateAgencyID, FiscalYearID, TrialAllocationName)
            If trial Is Nothing Then Return Tuple.Create(0, CType(Nothing, Decimal?), CType(Nothing, Integer?))
            Return Tuple.Create(trial.CaseloadAmount, trial.StateAllocation, trial.FundID)
        End Function

    End Class

End Namespace
