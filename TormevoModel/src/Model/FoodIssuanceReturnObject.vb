Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance return object: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceReturnObject

        Public Property ConcurrentOperationDetected As String
        Public Property EBTResponses As String
        Public Property IsSuccessfullyCommunicated As Boolean
        Public Property IsUnrecoverableFailure As Boolean

    End Class

End Namespace
