Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food category inflation record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodCategoryInflation
        Inherits ModelBase

        Public Property DurationInMonths As Integer
        Public Property FoodCategoryID As Integer
        Public Property ForecastComponentFoodCostInflationID As Integer
        Public Property InflationRate As Decimal


        Public Shared Function DeleteForecastComponentFoodCategoryInflation(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentFoodCategoryInflation(ID)
        End Function
    End Class

End Namespace
