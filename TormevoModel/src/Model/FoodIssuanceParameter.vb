Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance parameter: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceParameter

    End Class

End Namespace
