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
    End Class

End Namespace
