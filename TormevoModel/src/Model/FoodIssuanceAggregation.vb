Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance aggregation: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceAggregation

    End Class

End Namespace
