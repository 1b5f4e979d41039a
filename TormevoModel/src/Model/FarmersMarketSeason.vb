Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market season record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketSeason
        Inherits ModelBase

        Public Property FarmersMarketRedemptionPeriods As List(Of FarmersMarketRedemptionPeriod)
        Public Property MaximumFundingLevel As Integer

        Public Property SeasonStartDate As Date
        Public Property SeasonEndDate As Date

        Public Shared Function GetAllFarmersMarketSeasons() As List(Of FarmersMarketSeason)
            Return DataServicesFactory.GetFoodDataService().GetAllFarmersMarketSeasons()
        End Function

        ''' <summary>One season of each time frame (start and end date), the first of those sharing it.</summary>
        Public Shared Function SuppressDuplicateTimeFrames(Seasons As IEnumerable(Of FarmersMarketSeason)) As List(Of FarmersMarketSeason)
            Return Seasons.GroupBy(Function(_S) Tuple.Create(_S.SeasonStartDate, _S.SeasonEndDate)).Select(Function(_G) _G.First()).ToList()
        End Function

        ''' <summary>The IDs of every season with the same time frame as the season of SeasonID.</summary>
        Public Shared Function GetSeasonIdsWithTimeFrame(SeasonID As Integer) As List(Of Integer)
            Dim Seasons = GetAllFarmersMarketSeasons()
            Dim Season = Seasons.FirstOrDefault(Function(_S) _S.ID = SeasonID)
            If Season Is Nothing Then Return New List(Of Integer)
            Return Seasons.Where(Function(_S) _S.SeasonStartDate = Season.SeasonStartDate AndAlso _S.SeasonEndDate = Season.SeasonEndDate).Select(Function(_S) _S.ID).ToList()
        End Function
        ''' <summary>The state agency whose season it is.</summary>
        Public Property StateAgencyID As Integer

    End Class

End Namespace
