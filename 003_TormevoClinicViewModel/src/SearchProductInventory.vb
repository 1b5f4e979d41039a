''' <summary>
''' Screen that searches product inventory and collects the items selected.
''' </summary>
Public Class SearchProductInventory
    Inherits ViewModelBase
End Class
