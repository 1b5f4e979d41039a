''' <summary>
''' Screen that edits a product inventory item.
''' </summary>
Public Class EditProductItem
    Inherits ViewModelBase
End Class
