Namespace Tormevo.Model
    ''' <summary>
    ''' Returned Formula Void Food Instrument record, as the view models read it.
    ''' </summary>
    Public Class ReturnedFormulaVoidFoodInstrument
        Public Property FoodInstrument As FoodInstrument
        Public Property FoodInstrumentID As Integer
    End Class
End Namespace
