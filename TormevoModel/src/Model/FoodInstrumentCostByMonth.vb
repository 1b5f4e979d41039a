Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument cost by month: result passed between the view models and the data services.
    ''' </summary>
    Public Class FoodInstrumentCostByMonth

    End Class

End Namespace
