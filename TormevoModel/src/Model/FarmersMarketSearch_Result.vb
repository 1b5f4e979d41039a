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

    End Class

End Namespace
