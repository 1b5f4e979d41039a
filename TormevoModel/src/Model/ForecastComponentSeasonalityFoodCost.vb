Namespace Tormevo.Model
    ''' <summary>
    ''' A forecast component that adjusts food cost by its seasonal pattern over the year.
    ''' </summary>
    Public Class ForecastComponentSeasonalityFoodCost
        Inherits ForecastComponentBaseClass

        Public Shared Function GetForecastComponentSeasonalityFoodCostList() As List(Of ForecastComponentSeasonalityFoodCost)
            Return DataServicesFactory.GetFinanceDataService().GetAllForecastComponentSeasonalityFoodCosts()
        End Function

        ''' <summary>Deletes the component and its ForecastComponent; False when there was none.</summary>
        Public Shared Function DeleteForecastComponentSeasonalityFoodCostbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentSeasonalityFoodCost(ID)
        End Function
    End Class
End Namespace
