''' <summary>
''' One food instrument found by a food instrument search: serial number, vendor and amounts.
''' </summary>
Public Class FoodInstrumentsSearchHelperVM
    Inherits ViewModelBase
End Class
