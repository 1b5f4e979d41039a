Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument override with vendor record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentOverrideWithVendor
        Inherits ModelBase

    End Class

End Namespace
