Namespace Tormevo.Model
    ''' <summary>
    ''' Month End Close record, as the view models read it.
    ''' </summary>
    Public Class MonthEndClose
        Inherits ModelBase

        Public Property ParticipationMonthID As Integer
        Public Property IsMonthReopen As Boolean
        Public Property CommentThreadID As Integer?
        Public Property MonthClosedOnDateTime As Date
        Public Property MonthClosedByAppUserID As Integer
        Public Property FoodRedeemedCount As Integer
        Public Property FoodVoidedCount As Integer
        Public Property FoodExpiredCount As Integer
        Public Property FIUnmatched As String
        Public Property StateAgencyID As Integer
        Public Property IsPreClosureEstimate As Boolean
        Public Property ParticipationCount As Integer
        Public Property FoodIssuedCount As Integer
        Public Property FoodRedemptionAmountPaid As String
    End Class
End Namespace
