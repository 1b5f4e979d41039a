''' <summary>
''' Chart of a forecast component (participation trend, seasonality of food cost, ...).
''' </summary>
Public Class ForecastComponentChartControl
    Inherits ViewModelBase
End Class
