Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance return object: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceReturnObject

    End Class

End Namespace
