Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast model record, as the view models read it.
    ''' </summary>
    Public Class ForecastModel
        Inherits ModelBase

        Public Property Is798Model As Boolean
        Public Property Name As String

        Public Property StateAgencyID As Integer

        Public Sub New()
        End Sub

        ''' <summary>A new forecast model of the state agency.</summary>
        Public Sub New(StateAgencyID As Integer)
            Me.StateAgencyID = StateAgencyID
        End Sub

        Public Shared Function GetAllForecastModels(StateAgencyID As Integer) As List(Of ForecastModel)
            Return DataServicesFactory.GetFinanceDataService().GetAllForecastModels(StateAgencyID)
        End Function

        ''' <summary>The state agency's forecast model used for the FNS-798 report; Nothing when it has none.</summary>
        Public Shared Function Get798Model(StateAgencyID As Integer) As ForecastModel
            Return GetAllForecastModels(StateAgencyID).FirstOrDefault(Function(m) m.Is798Model)
        End Function

        ''' <summary>The model's current and projected figures for each participation month from StartDate to EndDate.</summary>
        Public Function GetMonthlyProjections(StartDate As Date, EndDate As Date) As IList(Of Projection)
            Return DataServicesFactory.GetFinanceDataService().GetForecastMonthlyProjections(ID, StartDate, EndDate)
        End Function

        ''' <summary>The rebate amount the model projects for the participation month.</summary>
        Public Function GetProjectedRebateAmount(ParticipationMonthID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetForecastProjectedRebateAmount(ID, ParticipationMonthID)
        End Function

        ''' <summary>The food expenditure the model projects for the participation month.</summary>
        Public Function GetFoodExpenditureByMonth(ParticipationMonthID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetForecastFoodExpenditure(ID, ParticipationMonthID)
        End Function
    End Class

End Namespace
