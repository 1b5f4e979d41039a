Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload local agency record, as the view models read it.
    ''' </summary>
    Public Class CaseloadLocalAgency
        Inherits ModelBase

        Public Property CaseloadAmount As Decimal
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As String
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
        Public Property UnderThresholdPercent As Decimal
        Public Property Version As String
        Public Property CalculatedCaseloadAmount As Integer?

    End Class

End Namespace
