Namespace Tormevo.Model

    ' How many participants each state agency, local agency and clinic is allotted in a fiscal year,
    ' read and saved through the finance data service.

    Partial Public Class CaseloadStateAgency

        ''' <summary>The state agency's caseload for the year (its latest version); 0 when none was set.</summary>
        Public Shared Function GetCaseloadAssignmentValue(StateAgencyID As Integer, FiscalYearID As Integer) As Integer
            Return CInt(DataServicesFactory.GetFinanceDataService().GetCaseloadStateAgencies(FiscalYearID).Where(Function(c) c.StateAgencyID = StateAgencyID).
                OrderByDescending(Function(c) c.Version).Select(Function(c) c.CaseloadAmount).FirstOrDefault())
        End Function

        Public Shared Function Save(Caseload As CaseloadStateAgency) As Integer
            Caseload.ID = DataServicesFactory.GetFinanceDataService().SaveCaseloadStateAgency(Caseload)
            Return Caseload.ID
        End Function

    End Class

End Namespace
