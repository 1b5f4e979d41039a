Namespace Tormevo.Model
    ''' <summary>
    ''' Returned Formula Issued Food Instrument record, as the view models read it.
    ''' </summary>
    Public Class ReturnedFormulaIssuedFoodInstrument
        Public Property FoodInstrument As FoodInstrument
        Public Property FoodInstrumentID As Integer
    End Class
End Namespace
