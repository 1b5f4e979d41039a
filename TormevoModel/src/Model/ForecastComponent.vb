Namespace Tormevo.Model
    ''' <summary>
    ''' What every forecast component has in common: its name and kind (ForecastComponentTypeEnum).
    ''' The kind's own values are kept in ForecastComponentFoodCostInflation, ...FoodBasket,
    ''' ...RebateContractChange and the other component records, which point at it.
    ''' </summary>
    Public Class ForecastComponent
        Inherits ModelBase

        Public Property Name As String
        Public Property ctForecastComponentTypeID As Integer
    End Class
End Namespace
