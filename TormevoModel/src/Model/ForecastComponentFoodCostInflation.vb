Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food cost inflation record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodCostInflation
        Inherits ModelBase

        Public Property DurationInMonths As Integer
        Public Property ForecastComponentFoodCategoryInflations As List(Of ForecastComponentFoodCategoryInflation)
        Public Property OverallInflationRate As Decimal

        Public Property ForecastComponent As ForecastComponent
        Public Property ForecastComponentID As Integer
    End Class

End Namespace
