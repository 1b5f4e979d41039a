Namespace Tormevo.Model

    ''' <summary>
    ''' A clinic's amounts in a named caseload trial allocation of a fiscal year.
    ''' </summary>
    Public Class CaseloadTrialClinic
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property AllocationName As String
        Public Property Version As String
        Public Property ClinicID As Integer
        Public Property AllocationAmount As Decimal?
        Public Property CalculatedAllocationAmount As Decimal?
        Public Property CalculatedCaseloadAmount As Integer?
        Public Property CaseloadAmount As Decimal
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As String
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property IsPublished As Boolean
        Public Property OverThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date
        Public Property TrialAllocationName As String
        Public Property UnderThresholdPercent As Decimal

    End Class

End Namespace
