''' <summary>
''' One farmers market booklet offered in the void confirmation popup.
''' </summary>
Public Class FarmersMarketFoodInstrumentsVM
    Inherits ViewModelBase

    Public Sub New(FoodInstrument As Model.FarmersMarketFoodInstrument)
        Me.FoodInstrument = FoodInstrument
    End Sub

    Public ReadOnly Property FoodInstrument As Model.FarmersMarketFoodInstrument
End Class
