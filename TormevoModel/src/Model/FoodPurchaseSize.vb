Namespace Tormevo.Model

    ''' <summary>
    ''' Food purchase size record, as the view models read it.
    ''' </summary>
    Public Class FoodPurchaseSize
        Inherits ModelBase

        Public Property ConversionFactor As Decimal
        Public Property Name As String

    End Class

End Namespace
