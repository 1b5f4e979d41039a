Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload local agency record, as the view models read it.
    ''' </summary>
    Public Class CaseloadLocalAgency
        Inherits ModelBase

        Public Property CaseloadAmount As Decimal
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As List(Of Decimal)
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property FiscalYearID As Integer
        Public Property IsPublished As Boolean
        Public Property LocalAgency As LocalAgency
        Public Property LocalAgencyID As Integer
        Public Property OverThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date?
        Public Property CalculatedCaseloadAmount As Decimal?

        ''' <summary>The local agency's assigned caseload for the fiscal year (0 when none).</summary>
        Public Shared Function GetCaseloadAssignment(LocalAgencyID As Integer, FiscalYearID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetCaseloadLocalAgencies(0, FiscalYearID, Nothing).Where(Function(c) c.LocalAgencyID = LocalAgencyID).Sum(Function(c) c.CaseloadAmount)
        End Function

        ''' <summary>A row per local agency of the state agency, from the named trial allocation when one is given, with last year's caseload and participation.</summary>
        Public Shared Function GetByStateAgencyIDWithPriorYearData(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadLocalAgency)
            Return DataServicesFactory.GetFinanceDataService().GetCaseloadLocalAgencies(StateAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Shared Sub SaveList(Caseloads As List(Of CaseloadLocalAgency))
            DataServicesFactory.GetFinanceDataService().SaveCaseloadLocalAgencies(Caseloads)
        End Sub
        Public Property UnderThresholdPercent As Decimal
        Public Property Version As String


        ''' <summary>The local agency's caseload for the fiscal year from its latest version, published or not; 0 when none is saved.</summary>
        Public Shared Function GetUnpublishedCaseloadAssignment(LocalAgencyID As Integer, FiscalYearID As Integer) As Decimal
            Dim latest = DataServicesFactory.GetFinanceDataService().GetCaseloadLocalAgencies(0, FiscalYearID, Nothing).Where(Function(c) c.LocalAgencyID = LocalAgencyID).OrderBy(Function(c) c.Version).LastOrDefault()
            Return If(latest Is Nothing, 0D, latest.CaseloadAmount)
        End Function
    End Class

End Namespace
