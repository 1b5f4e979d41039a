Namespace Tormevo.Model

    ''' <summary>
    ''' Food basket detail record, as the view models read it.
    ''' </summary>
    Public Class FoodBasketDetail
        Inherits ModelBase

    End Class

End Namespace
