Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument search helper class: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodInstrumentSearchHelperClass

    End Class

End Namespace
