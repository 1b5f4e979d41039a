Namespace Tormevo.Model

    ''' <summary>
    ''' EBT void detail record, as the view models read it.
    ''' </summary>
    Public Class EBTVoidDetail
        Inherits ModelBase

        Public Property FoodSubcategoryID As Integer
        Public Property Quantity As Integer

    End Class

End Namespace
