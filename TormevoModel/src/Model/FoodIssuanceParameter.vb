Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance parameter: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceParameter

        Public Property ClinicID As Integer
        Public Property FoodInstrumentsFormulaWarehouse As List(Of Object)
        Public Property FoodInstrumentsLocalInventory As List(Of Object)
        Public Property FormulaOrderFormulaWarehouse As List(Of Object)
        Public Property ProductIssuanceLocalInventory As List(Of Object)
        Public Property FoodInstrumentsNormal As New List(Of FoodInstrument)
        Public Property ParticipationIDs As List(Of Integer)

    End Class

End Namespace
