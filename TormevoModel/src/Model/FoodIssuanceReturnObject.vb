Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance return object: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceReturnObject

        Public Property ConcurrentOperationDetected As Boolean
        Public Property FormulaInsufficient As Boolean
        ''' <summary>Food instruments the EBT host voided on its own while the benefits were adjusted.</summary>
        Public Property AutomaticallyVoidedFoodInstruments As List(Of FoodInstrument)
        ''' <summary>The benefit adjustments sent to the EBT host, each with the host's answer.</summary>
        Public Property EBTResponses As List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest))
        Public Property IsSuccessfullyCommunicated As Boolean
        Public Property IsUnrecoverableFailure As Boolean

        ''' <summary>The error code of the first failed EBT answer; Nothing when none failed.</summary>
        Public Function GetEBTErrorCode() As String
            If EBTResponses Is Nothing Then Return Nothing
            Return EBTResponses.Where(Function(p) p.Response IsNot Nothing AndAlso Not p.Response.IsSuccess).Select(Function(p) p.Response.ErrorCode).FirstOrDefault()
        End Function

        Public Function GetAutomaticallyVoidedFoodInstrumentCount() As Integer
            Return If(AutomaticallyVoidedFoodInstruments Is Nothing, 0, AutomaticallyVoidedFoodInstruments.Count)
        End Function

        ''' <summary>The benefit adjustments and answers of all the issuances, in order.</summary>
        Public Shared Function GetEBTAdjustBenefitResponses(ReturnObjects As IEnumerable(Of FoodIssuanceReturnObject)) As List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest))
            Return If(ReturnObjects, Enumerable.Empty(Of FoodIssuanceReturnObject)()).
                Where(Function(r) r IsNot Nothing AndAlso r.EBTResponses IsNot Nothing).
                SelectMany(Function(r) r.EBTResponses).ToList()
        End Function

        ''' <summary>The food instruments the issuance saved, with their IDs and serial numbers, in the order sent.</summary>
        Public Property IssuedFoodInstruments As List(Of FoodInstrument)
        ''' <summary>The formula wizard's local-inventory vouchers the issuance saved, in the order sent.</summary>
        Public Property IssuedLocalInventoryFoodInstruments As List(Of FoodInstrument)
        ''' <summary>The formula wizard's formula-warehouse vouchers the issuance saved, in the order sent.</summary>
        Public Property IssuedFormulaWarehouseFoodInstruments As List(Of FoodInstrument)

    End Class

End Namespace
