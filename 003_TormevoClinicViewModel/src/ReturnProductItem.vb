''' <summary>
''' Screen that returns product inventory items and collects the items checked.
''' </summary>
Public Class ReturnProductItem
    Inherits ViewModelBase
End Class
