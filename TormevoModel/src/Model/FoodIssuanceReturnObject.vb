Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance return object: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceReturnObject

        Public Property ConcurrentOperationDetected As Boolean
        Public Property FormulaInsufficient As Boolean
        ''' <summary>Food instruments the EBT host voided on its own while the benefits were adjusted.</summary>
        Public Property AutomaticallyVoidedFoodInstruments As List(Of FoodInstrument)
        Public Property EBTResponses As String
        Public Property IsSuccessfullyCommunicated As Boolean
        Public Property IsUnrecoverableFailure As Boolean

        Public Function GetAutomaticallyVoidedFoodInstrumentCount() As Integer
            Return If(AutomaticallyVoidedFoodInstruments Is Nothing, 0, AutomaticallyVoidedFoodInstruments.Count)
        End Function

    End Class

End Namespace
