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
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As String
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property IsPublished As Boolean
        Public Property OverThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date?
        Public Property UnderThresholdPercent As Decimal

        ' The allocation screen's names for the trial's name and amounts.
        Public Property TrialAllocationName As String
            Get
                Return AllocationName
            End Get
            Set(value As String)
                AllocationName = value
            End Set
        End Property

        Public Property CaseloadAmount As Decimal
            Get
                Return AllocationAmount.GetValueOrDefault()
            End Get
            Set(value As Decimal)
                AllocationAmount = value
            End Set
        End Property

        Public Property CalculatedCaseloadAmount As Integer?
            Get
                Return If(CalculatedAllocationAmount.HasValue, CInt(CalculatedAllocationAmount.Value), New Integer?())
            End Get
            Set(value As Integer?)
                CalculatedAllocationAmount = value
            End Set
        End Property

    End Class

End Namespace
