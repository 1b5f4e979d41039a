Namespace Tormevo.Model

    ''' <summary>
    ''' Food cost report: result passed between the view models and the data services.
    ''' </summary>
    Public Class FoodCostReport

    End Class

End Namespace
