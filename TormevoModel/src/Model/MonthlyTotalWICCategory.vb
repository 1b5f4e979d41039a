Namespace Tormevo.Model

    ''' <summary>
    ''' The precomputed participation count of one food classification (WIC category) in one month of a state agency.
    ''' </summary>
    Public Class MonthlyTotalWICCategory
        Inherits ModelBase

        Public Property StateAgencyID As Integer
        Public Property FoodClassificationID As Integer
        Public Property MonthStartDate As Date
        Public Property ParticipationCount As Integer

        ''' <summary>The state agency's monthly totals of the months that start within the range.</summary>
        Public Shared Function GetInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of MonthlyTotalWICCategory)
            Return DataServicesFactory.GetFinanceDataService().GetMonthlyTotalWICCategoriesInRange(StateAgencyID, StartDate, EndDate)
        End Function

    End Class

End Namespace
