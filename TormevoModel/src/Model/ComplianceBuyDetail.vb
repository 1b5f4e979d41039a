Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy detail record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyDetail
        Inherits ModelBase

        Public Property ComplianceBuyFoodInstrumentDetails As List(Of ComplianceBuyFoodInstrumentDetail)
        Public Property FoodInstrument As FoodInstrument
        Public Property FoodInstrumentID As Integer?
        Public Property ReceiptTotalAmount As Decimal

    End Class

End Namespace
