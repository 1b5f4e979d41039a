Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument rejection record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentRejection
        Inherits ModelBase

    End Class

End Namespace
