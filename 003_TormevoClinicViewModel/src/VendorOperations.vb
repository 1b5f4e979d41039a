''' <summary>
''' The operations of a vendor store: registers, square footage, sales.
''' </summary>
Public Class VendorOperations
    Inherits ViewModelBase
End Class
