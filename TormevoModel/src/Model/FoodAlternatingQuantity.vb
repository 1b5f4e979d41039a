Namespace Tormevo.Model

    ''' <summary>
    ''' Food alternating quantity record, as the view models read it.
    ''' </summary>
    Public Class FoodAlternatingQuantity
        Inherits ModelBase

    End Class

End Namespace
