Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument void record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentVoid
        Inherits ModelBase

        Public Property FIVoidReason As Lookup.FIVoidReason
        Public Property VoidDate As Date

        ''' <summary>The voided food instrument.</summary>
        Public Property FoodInstrumentID As Integer

        ''' <summary>Why it was voided (lookup FIVoidReason ID).</summary>
        Public Property lkFIVoidReasonID As Integer

    End Class

End Namespace
