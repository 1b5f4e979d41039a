''' <summary>
''' One food instrument found by a food instrument search: serial number, vendor and amounts.
''' </summary>
Public Class FoodInstrumentsSearchHelperVM
    Inherits ViewModelBase

    Public Property FoodInstrumentID As Integer
    Public Property SerialNumber As Decimal
    Public Property VendorID As Integer?
    Public Property PaidAmount As Decimal?
    Public Property PresentmentAmount As Decimal?
End Class
