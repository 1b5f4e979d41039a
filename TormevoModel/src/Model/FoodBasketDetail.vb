Namespace Tormevo.Model

    ''' <summary>
    ''' Food basket detail record, as the view models read it.
    ''' </summary>
    Public Class FoodBasketDetail
        Inherits ModelBase

        Public Property FoodBasketID As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property IsGeneric As Boolean
        Public Property Quantity As Integer
        Public Property RequiredRedemptionCount As Integer
        Public Property Size As Integer

    End Class

End Namespace
