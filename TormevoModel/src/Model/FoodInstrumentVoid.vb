Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument void record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentVoid
        Inherits ModelBase

        Public Property FIVoidReason As Lookup.FIVoidReason
        Public Property VoidDate As Date

    End Class

End Namespace
