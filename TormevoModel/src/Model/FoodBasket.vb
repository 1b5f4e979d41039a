Namespace Tormevo.Model

    ''' <summary>
    ''' Food basket record, as the view models read it.
    ''' </summary>
    Public Class FoodBasket
        Inherits ModelBase

    End Class

End Namespace
