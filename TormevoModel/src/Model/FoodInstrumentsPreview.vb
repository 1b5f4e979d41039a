Namespace Tormevo.Model

    ''' <summary>
    ''' Food instruments preview: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodInstrumentsPreview

    End Class

End Namespace
