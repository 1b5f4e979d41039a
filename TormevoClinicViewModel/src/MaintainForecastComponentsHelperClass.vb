' Wraps one forecast component so a view can show its name and a readable label for its concrete
' type. The constructor stores the component, and each property reads from it on every access, so
' the values follow the component's current state.
Imports Tormevo.Model

Public Class MaintainForecastComponentsHelperClass

    Private m_ForecastComponentBaseClass As ForecastComponentBaseClass

    Public ReadOnly Property ForecastComponentBaseClass As ForecastComponentBaseClass
        Get
            Return m_ForecastComponentBaseClass
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return m_ForecastComponentBaseClass.Name
        End Get
    End Property

    Public ReadOnly Property ModelType As String
        Get

            ' The match is on the exact runtime type, so a class derived from any listed type
            ' falls through to the empty label.
            Select Case m_ForecastComponentBaseClass.GetType
                Case GetType(ForecastComponentExternalFactor)
                    Return ("External Factor Forecast Component")
                Case GetType(ForecastComponentFoodCostInflation)
                    Return ("Food Cost Inflation Forecast Component")
                Case GetType(ForecastComponentSeasonalityFoodCost)
                    Return ("Food Cost Seasonality Inflation Forecast Component")
                Case GetType(ForecastComponentParticipationTrendByMonth)
                    Return ("Participation Monthly Trend Forecast Component")
                Case GetType(ForecastComponentParticipationGrowth)
                    Return ("Participation Growth Forecast Component")
                Case GetType(ForecastComponentRebateContractChange)
                    Return ("Rebate Contract Change Forecast Component")
                Case GetType(ForecastComponentWaitList)
                    Return ("Waiting List Forecast Component")
                ' Unlisted component types get an empty label instead of an error.
                Case Else
                    Return (String.Empty)
            End Select

        End Get
    End Property

    ''' <summary>
    ''' The component is stored as given, and passing Nothing makes Description and ModelType throw
    ''' when read.
    ''' </summary>
    Sub New(forecastComponentBaseClass As ForecastComponentBaseClass)
        m_ForecastComponentBaseClass = forecastComponentBaseClass
    End Sub

End Class
