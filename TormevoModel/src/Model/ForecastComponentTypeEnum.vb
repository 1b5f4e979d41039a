Namespace Tormevo.Model
    ''' <summary>
    ''' The kinds of forecast component a forecast model combines (ctForecastComponentTypeID; the
    ''' ForecastComponentType code table, where 3 is a food basket).
    ''' </summary>
    Public Enum ForecastComponentTypeEnum
        FoodCostInflation = 1
        FoodCategoryCostInflation = 2
        ParticipationTrendByMonth = 4
        ParticipationGrowth = 5
        WaitlistPlacementDistribution = 6
        RebateContractChange = 7
        ExternalFactorAnalysis = 8
    End Enum

    ''' <summary>
    ''' The same codes under the names the wait list screens use.
    ''' </summary>
    Public Enum ForecastComponentTypeID
        WaitList_FC = ForecastComponentTypeEnum.WaitlistPlacementDistribution
    End Enum
End Namespace
