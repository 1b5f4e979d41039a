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
        Public Property FIUnmatched As Integer?
        Public Property StateAgencyID As Integer
        Public Property IsPreClosureEstimate As Boolean
        Public Property ParticipationCount As Integer
        Public Property FoodIssuedCount As Integer
        Public Property FoodRedemptionAmountPaid As Decimal
        ''' <summary>The participation month this close is for.</summary>
        Public Property ParticipationMonth As ParticipationMonth

        ''' <summary>Adds the close record, or updates it when it has an ID; returns its ID.</summary>
        Public Function Save() As Integer
            Return DataServicesFactory.GetFinanceDataService().SaveMonthEndClose(Me)
        End Function

        Public Shared Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As MonthEndClose
            Return DataServicesFactory.GetFinanceDataService().GetMonthEndCloseByParticipationMonth(ID, StateAgencyID)
        End Function

        ''' <summary>Fills the summaries of the food benefits issued, voided and redeemed in the state agency's month, one row a food category.</summary>
        Public Shared Sub GetFoodBenefitDetails(EnrollmentOrExtensions As List(Of CatHelper), Lostorbconvert As List(Of CatHelper), PurchaseCategoryList As List(Of CatHelper), Month As ParticipationMonth, StateAgencyID As Integer)
            Dim Summaries = DataServicesFactory.GetFinanceDataService().GetFoodBenefitDetails(Month, StateAgencyID)
            EnrollmentOrExtensions.AddRange(Summaries(0))
            Lostorbconvert.AddRange(Summaries(1))
            PurchaseCategoryList.AddRange(Summaries(2))
        End Sub

        Public Shared Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose
            Return DataServicesFactory.GetFinanceDataService().GetLastClosedMonth(GetStateAgencyID)
        End Function

        Public Shared Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose)
            Return DataServicesFactory.GetFinanceDataService().GetAllClosedMonths(GetStateAgencyID)
        End Function

        Public Shared Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer)
            Return DataServicesFactory.GetFinanceDataService().GetClosedParticipationMonthIDs(StateAgencyID)
        End Function

        ''' <summary>Who reopened the month; Nothing while it is not reopened.</summary>
        Public Property MonthReopenByAppUserID As Integer?
        ''' <summary>When the month was reopened; Nothing while it is not reopened.</summary>
        Public Property MonthReopenOnDateTime As Date?
    End Class
End Namespace
