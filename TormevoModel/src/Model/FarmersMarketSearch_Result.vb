Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FarmersMarketSearch_Result

    End Class

End Namespace
