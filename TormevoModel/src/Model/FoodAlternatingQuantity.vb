Namespace Tormevo.Model

    ''' <summary>
    ''' Food alternating quantity record, as the view models read it.
    ''' </summary>
    Public Class FoodAlternatingQuantity
        Inherits ModelBase

        Public Property FoodClassificationID As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property MaximumQuantity As Integer
        Public Property Month1Quantity As Integer
        Public Property Month2Quantity As Integer

    End Class

End Namespace
