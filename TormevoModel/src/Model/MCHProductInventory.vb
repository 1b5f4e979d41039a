Namespace Tormevo.Model
    ''' <summary>
    ''' MCHProduct Inventory record, as the view models read it.
    ''' </summary>
    Public Class MCHProductInventory
    End Class
End Namespace
