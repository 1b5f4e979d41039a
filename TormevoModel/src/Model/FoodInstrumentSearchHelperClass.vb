Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument search helper class: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodInstrumentSearchHelperClass

        Public Property FIExceptionID As Integer
        Public Property FIVendorRedemptionDate As Date
        Public Property FoodInstrumentTypeID As Integer
        Public Property ID As Integer
        Public Property PaidAmount As Decimal
        Public Property PresentmentAmount As Decimal
        Public Property SerialNumber As String
        Public Property VendorName As String
        Public Property VendorNumber As Integer
        Public Property ctFIExceptionID As Integer?

    End Class

End Namespace
