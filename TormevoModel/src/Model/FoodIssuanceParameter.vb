Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance parameter: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceParameter

        Public Property ClinicID As Integer
        Public Property FoodInstrumentsFormulaWarehouse As List(Of Object)
        Public Property FoodInstrumentsLocalInventory As List(Of Object)
        Public Property FormulaOrderFormulaWarehouse As New List(Of FormulaOrder)
        Public Property ProductIssuanceLocalInventory As List(Of Object)
        Public Property FoodInstrumentsNormal As New List(Of FoodInstrument)
        Public Property ParticipationIDs As List(Of Integer)

        ''' <summary>The participations the issuance records, kept until they are signed for.</summary>
        Public Property ParticipationsTemporaryStorage As New List(Of DelayedSignatureParticipation)
        ''' <summary>Which food instruments each of those participations covers, kept until they are signed for.</summary>
        Public Property ParticipationToFITemporaryStorage As New List(Of DelayedSignatureFoodInstrumentParticipation)

        ''' <summary>
        ''' Issues the food instruments of each parameter on that server (server 1 is the central one);
        ''' one return object a parameter, with the instruments as saved.
        ''' </summary>
        Public Shared Function ReplacementIssuance(ServerID As Integer, Parameters As List(Of FoodIssuanceParameter)) As List(Of FoodIssuanceReturnObject)
            Dim results As New List(Of FoodIssuanceReturnObject)
            For Each parameter In If(Parameters, New List(Of FoodIssuanceParameter))
                Dim issued = FoodInstrument.IssueFoodInstruments(ServerID, parameter.FoodInstrumentsNormal, 0D, ServerID <> 1)
                results.Add(New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IssuedFoodInstruments = issued})
            Next
            Return results
        End Function

    End Class

End Namespace
