Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument override with vendor record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentOverrideWithVendor
        Inherits ModelBase

        Public Property ACHPaymentDate As Date
        Public Property FIOverridePaymentReasonID As Integer
        Public Property FISerialNumber As Integer
        Public Property OverrideDatetime As String
        Public Property OverridePaymentAmount As Decimal
        Public Property VendorID As Integer?
        Public Property VendorName As String

    End Class

End Namespace
