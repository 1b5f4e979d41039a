Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument detail record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentDetail
        Inherits ModelBase

    End Class

End Namespace
