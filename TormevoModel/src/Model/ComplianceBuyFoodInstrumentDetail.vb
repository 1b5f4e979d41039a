Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy food instrument detail record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyFoodInstrumentDetail
        Inherits ModelBase

        Public Property ConversionFactor As Decimal
        Public Property FoodInstrumentDetail As FoodInstrumentDetail
        Public Property FoodInstrumentDetailID As Integer
        Public Property ItemCost As Decimal?
        Public Property MaximumQuantity As Integer
        Public Property ReceiptQuantity As Integer?
        Public Property UnitOfMeasure As String

    End Class

End Namespace
