Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FarmersMarketSearch_Result

        Public Property FarmerContractBegin As String
        Public Property FarmerContractEnd As String
        Public Property FarmerID As Integer
        Public Property FarmerName As String
        Public Property FarmerStamp As String
        Public Property FarmerStatus As String

        Public Property MarketID As Integer
        Public Property MarketStamp As String
        Public Property MarketName As String
        Public Property MarketStatus As Boolean
        Public Property MarketContractBegin As Date
        Public Property MarketContractEnd As Date
    End Class

End Namespace
