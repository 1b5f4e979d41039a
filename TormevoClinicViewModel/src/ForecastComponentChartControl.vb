''' <summary>
''' Chart of a forecast component (participation trend, seasonality of food cost, ...).
''' </summary>
Public Class ForecastComponentChartControl
    Inherits ViewModelBase

    ''' <summary>A new component of the kind (ForecastComponentTypeEnum) is charted.</summary>
    Public Sub New(ForecastComponentTypeID As Integer)
        Me.ForecastComponentTypeID = ForecastComponentTypeID
    End Sub

    ''' <summary>The stored component is charted.</summary>
    Public Sub New(Component As Model.ForecastComponentBaseClass)
        Me.Component = Component
        If Component.ForecastComponent IsNot Nothing Then ForecastComponentTypeID = Component.ForecastComponent.ctForecastComponentTypeID
    End Sub

    Public ReadOnly Property ForecastComponentTypeID As Integer
    Public ReadOnly Property Component As Model.ForecastComponentBaseClass
End Class
