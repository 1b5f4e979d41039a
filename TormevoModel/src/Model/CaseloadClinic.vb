Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload clinic record, as the view models read it.
    ''' </summary>
    Public Class CaseloadClinic
        Inherits ModelBase

        Public Property CaseloadAmount As Decimal
        Public Property Clinic As Clinic
        Public Property ClinicID As Integer
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As String
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property FiscalYearID As Integer
        Public Property IsPublished As Boolean
        Public Property OverThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date?
        Public Property UnderThresholdPercent As Decimal
        Public Property Version As String
        Public Property CalculatedCaseloadAmount As Integer?

    End Class

End Namespace
