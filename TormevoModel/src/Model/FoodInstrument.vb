Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrument
        Inherits ModelBase

    End Class

End Namespace
