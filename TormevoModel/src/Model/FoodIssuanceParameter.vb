Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance parameter: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceParameter

        Public Property ClinicID As Integer
        ''' <summary>The formula wizard's vouchers of formula from the formula warehouse, one a month, each with its order (FormulaOrderFormulaWarehouse, in the same order).</summary>
        Public Property FoodInstrumentsFormulaWarehouse As New List(Of FoodInstrument)
        ''' <summary>The formula wizard's voucher of the cans taken from the clinic's stock (ProductIssuanceLocalInventory).</summary>
        Public Property FoodInstrumentsLocalInventory As New List(Of FoodInstrument)
        Public Property FormulaOrderFormulaWarehouse As New List(Of FormulaOrder)
        Public Property ProductIssuanceLocalInventory As New List(Of ProductInventoryTransportObject)
        Public Property FoodInstrumentsNormal As New List(Of FoodInstrument)
        Public Property ParticipationIDs As List(Of Integer)

        ''' <summary>The participations the issuance records, kept until they are signed for.</summary>
        Public Property ParticipationsTemporaryStorage As New List(Of DelayedSignatureParticipation)
        ''' <summary>Which food instruments each of those participations covers, kept until they are signed for.</summary>
        Public Property ParticipationToFITemporaryStorage As New List(Of DelayedSignatureFoodInstrumentParticipation)

        ''' <summary>
        ''' Issues the food instruments of each parameter on that server (server 1 is the central one):
        ''' the regular ones, the local-inventory voucher, whose cans (ProductIssuanceLocalInventory) are
        ''' taken out of the clinic's stock, and the formula-warehouse vouchers, whose orders are stored.
        ''' One return object a parameter, with the instruments as saved; when the clinic's stock lacks
        ''' the cans, it reports FormulaInsufficient and nothing of that parameter is issued.
        ''' </summary>
        Public Shared Function ReplacementIssuance(ServerID As Integer, Parameters As List(Of FoodIssuanceParameter)) As List(Of FoodIssuanceReturnObject)
            Dim results As New List(Of FoodIssuanceReturnObject)
            For Each parameter In If(Parameters, New List(Of FoodIssuanceParameter))
                Dim stock = If(parameter.ProductIssuanceLocalInventory.Count = 0, Nothing, Warehouse.GetWarehouseByClinicID(parameter.ClinicID))
                If parameter.ProductIssuanceLocalInventory.Count <> 0 AndAlso (stock Is Nothing OrElse parameter.ProductIssuanceLocalInventory.GroupBy(Function(p) p.ProductID).Any(
                    Function(g) g.Sum(Function(p) p.Quantity) > If(stock.ProductInventories, New List(Of ProductInventory)).Where(Function(i) i.ProductID = g.Key).Sum(Function(i) i.QuantityOnHand))) Then
                    results.Add(New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .FormulaInsufficient = True})
                    Continue For
                End If
                Dim issued = FoodInstrument.IssueFoodInstruments(ServerID, parameter.FoodInstrumentsNormal, 0D, ServerID <> 1)
                Dim result As New FoodIssuanceReturnObject With {.IsSuccessfullyCommunicated = True, .IssuedFoodInstruments = issued,
                    .IssuedLocalInventoryFoodInstruments = New List(Of FoodInstrument), .IssuedFormulaWarehouseFoodInstruments = New List(Of FoodInstrument)}
                If parameter.FoodInstrumentsLocalInventory.Count <> 0 Then result.IssuedLocalInventoryFoodInstruments = FoodInstrument.IssueFoodInstruments(ServerID, parameter.FoodInstrumentsLocalInventory, 0D, ServerID <> 1)
                For Each product In parameter.ProductIssuanceLocalInventory
                    stock.IssueProductFromInventory(product.ProductID, product.Quantity, product.TransactionType)
                Next
                If parameter.FoodInstrumentsFormulaWarehouse.Count <> 0 Then result.IssuedFormulaWarehouseFoodInstruments = FoodInstrument.IssueFoodInstruments(ServerID, parameter.FoodInstrumentsFormulaWarehouse, 0D, ServerID <> 1)
                For Index As Integer = 0 To Math.Min(parameter.FormulaOrderFormulaWarehouse.Count, result.IssuedFormulaWarehouseFoodInstruments.Count) - 1
                    Dim order = parameter.FormulaOrderFormulaWarehouse(Index)
                    order.FoodInstrument = result.IssuedFormulaWarehouseFoodInstruments(Index)
                    order.FoodInstrumentID = order.FoodInstrument.ID
                    order.Save()
                Next
                results.Add(result)
            Next
            Return results
        End Function

    End Class

End Namespace
