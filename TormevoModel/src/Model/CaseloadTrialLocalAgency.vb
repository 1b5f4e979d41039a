Namespace Tormevo.Model

    ''' <summary>
    ''' A local agency's amounts in a named caseload trial allocation of a fiscal year.
    ''' </summary>
    Public Class CaseloadTrialLocalAgency
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        ''' <summary>
        ''' Backing value for TrialAllocationName. Both properties read and write this same string,
        ''' so setting either one changes both.
        ''' </summary>
        Public Property AllocationName As String
        Public Property Version As String
        Public Property LocalAgencyID As Integer
        Public Property AllocationAmount As Decimal?
        Public Property CalculatedAllocationAmount As Decimal?
        Public Property CalculatedCaseloadAmount As Decimal?
        ''' <summary>
        ''' The value GetCaseloadAssignment adds up. Unlike the calculated amounts it is not
        ''' nullable, so a row that never had one set counts as 0.
        ''' </summary>
        Public Property CaseloadAmount As Decimal
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As List(Of Decimal)
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property IsPublished As Boolean
        Public Property OverThresholdPercent As Decimal
        Public Property UnderThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date?

        ''' <summary>The name of the trial allocation the row belongs to (AllocationName).</summary>
        Public Property TrialAllocationName As String
            Get
                Return AllocationName
            End Get
            Set(value As String)
                AllocationName = value
            End Set
        End Property

        ''' <summary>The local agency's caseload in the named trial allocation (0 when none).</summary>
        Public Shared Function GetCaseloadAssignment(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Decimal
            ' Loads every local agency row of that fiscal year and trial name, keeps those of the
            ' given local agency and sums their CaseloadAmount. With no match the sum is 0.
            ' Several matching rows, say versions with 100 and 120, give 220 rather than one of
            ' them.
            Return DataServicesFactory.GetFinanceDataService().GetCaseloadTrialLocalAgency(FiscalYearID, TrialAllocationName).Where(Function(c) c.LocalAgencyID = LocalAgencyID).Sum(Function(c) c.CaseloadAmount)
        End Function

        Public Shared Sub SaveList(Caseloads As List(Of CaseloadTrialLocalAgency))
            ' Hands the whole list to the finance data service in one call; nothing is checked or
            ' filtered here.
            DataServicesFactory.GetFinanceDataService().SaveCaseloadTrialLocalAgencies(Caseloads)
        End Sub

    End Class

End Namespace
