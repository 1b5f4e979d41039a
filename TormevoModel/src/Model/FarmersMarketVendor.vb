Namespace Tormevo.Model

    ''' <summary>
    ''' A farmer selling at a farmers' market in a season, with the farmer's and the market's stamps,
    ''' statuses and contract dates (the farmers and markets screen lists and imports them).
    ''' </summary>
    Public Class FarmersMarketVendor
        Inherits ModelBase

        Public Property FarmersMarketSeasonID As Integer
        ''' <summary>The same for every record of the farmer (its stamp); given when saved.</summary>
        Public Property FarmerID As Integer
        Public Property FarmerName As String
        Public Property FarmerStamp As String
        Public Property FarmerStatus As String
        Public Property FarmerContractBegin As Date?
        Public Property FarmerContractEnd As Date?
        ''' <summary>The same for every record of the market (its stamp); given when saved.</summary>
        Public Property MarketID As Integer
        Public Property MarketName As String
        Public Property MarketStamp As String
        Public Property MarketStatus As Boolean
        Public Property MarketContractBegin As Date
        Public Property MarketContractEnd As Date

        ''' <summary>
        ''' The farmers and markets of the season whose farmer name and market name contain the ones
        ''' given (case ignored; an empty name matches every one).
        ''' </summary>
        Public Shared Function GetFarmersMarketInfoByCriteria(FarmerName As String, MarketName As String, FarmersMarketSeasonID As Integer) As List(Of FarmersMarketSearch_Result)
            Return DataServicesFactory.GetFoodDataService().GetFarmersMarketVendors(FarmersMarketSeasonID).
                Where(Function(v) Contains(v.FarmerName, FarmerName) AndAlso Contains(v.MarketName, MarketName)).
                Select(Function(v) New FarmersMarketSearch_Result With {
                    .FarmerID = v.FarmerID, .FarmerName = v.FarmerName, .FarmerStamp = v.FarmerStamp, .FarmerStatus = v.FarmerStatus,
                    .FarmerContractBegin = If(v.FarmerContractBegin.HasValue, v.FarmerContractBegin.Value.ToShortDateString(), String.Empty),
                    .FarmerContractEnd = If(v.FarmerContractEnd.HasValue, v.FarmerContractEnd.Value.ToShortDateString(), String.Empty),
                    .MarketID = v.MarketID, .MarketName = v.MarketName, .MarketStamp = v.MarketStamp, .MarketStatus = v.MarketStatus,
                    .MarketContractBegin = v.MarketContractBegin, .MarketContractEnd = v.MarketContractEnd}).
                OrderBy(Function(r) r.FarmerName).ThenBy(Function(r) r.MarketName).ToList()
        End Function

        Private Shared Function Contains(Text As String, Part As String) As Boolean
            If String.IsNullOrWhiteSpace(Part) Then Return True
            Return Text IsNot Nothing AndAlso Text.IndexOf(Part.Trim(), StringComparison.OrdinalIgnoreCase) >= 0
        End Function

    End Class

End Namespace
