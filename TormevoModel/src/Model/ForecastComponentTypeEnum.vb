Namespace Tormevo.Model

    ''' <summary>The forecast components, by their ForecastComponentType lookup ID.</summary>
    Public Enum ForecastComponentTypeEnum
        ParticipationGrowth = 1
        ParticipationTrendByMonth = 2
        FoodCostInflation = 3
        FoodCategoryCostInflation = 4
        RebateContractChange = 5
        WaitlistPlacementDistribution = 6
        ExternalFactorAnalysis = 7
    End Enum

End Namespace
