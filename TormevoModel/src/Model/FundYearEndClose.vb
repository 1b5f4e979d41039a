Namespace Tormevo.Model

    ''' <summary>
    ''' Fund year end close record, as the view models read it.
    ''' </summary>
    Public Class FundYearEndClose
        Inherits ModelBase

        Public Property CommentThreadID As Integer?
        Public Property FiscalYearID As Integer
        Public Property FundID As Integer
        Public Property IsYearReopen As Boolean
        Public Property YearClosedByAppUserID As Integer
        Public Property YearClosedOnDateTime As Date
        Public Property YearReopenByAppUserID As Integer
        Public Property YearReopenOnDateTime As Date

    End Class

End Namespace
