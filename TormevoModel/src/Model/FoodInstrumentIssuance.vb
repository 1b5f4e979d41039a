Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument issuance record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentIssuance
        Inherits ModelBase

    End Class

End Namespace
