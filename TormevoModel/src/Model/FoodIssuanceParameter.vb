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

    End Class

End Namespace
