Namespace Tormevo.Model

    ''' <summary>
    ''' A state agency's caseload (and fund allocation) in a named trial allocation of a fiscal year.
    ''' </summary>
    Public Class CaseloadTrialStateAgency
        Inherits ModelBase

        Public Property TrialAllocationName As String
        Public Property StateAgencyID As Integer
        Public Property FiscalYearID As Integer
        Public Property CaseloadAmount As Decimal
        Public Property FundID As Integer?
        Public Property StateAllocation As Decimal?
        Public Property Version As Integer
        Public Property CommentThreadID As Integer?

        ''' <summary>The trial's caseload, state allocation and fund for the state agency (latest version); 0 and Nothing when none.</summary>
        Public Shared Function GetCaseloadAssignmentValue(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Tuple(Of Integer, Decimal?, Integer?)
            Dim trial As CaseloadTrialStateAgency = DataServicesFactory.GetFinanceDataService().GetCaseloadTrialStateAgencies(FiscalYearID, TrialAllocationName).
                Where(Function(t) t.StateAgencyID = StateAgencyID).OrderByDescending(Function(t) t.Version).FirstOrDefault()
            If trial Is Nothing Then Return Tuple.Create(0, New Decimal?(), New Integer?())
            Return Tuple.Create(CInt(trial.CaseloadAmount), trial.StateAllocation, trial.FundID)
        End Function

        Public Shared Function Save(Trial As CaseloadTrialStateAgency) As Integer
            Trial.ID = DataServicesFactory.GetFinanceDataService().SaveCaseloadTrialStateAgency(Trial)
            Return Trial.ID
        End Function

    End Class

End Namespace
