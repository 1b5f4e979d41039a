Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument void record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentVoid
        Inherits ModelBase

    End Class

End Namespace
