Namespace Tormevo.Model

    ''' <summary>
    ''' Food purchase size record, as the view models read it.
    ''' </summary>
    Public Class FoodPurchaseSize
        Inherits ModelBase

    End Class

End Namespace
