Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Transfer Request Submit To Type lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryTransferRequestSubmitToType
        Inherits LookupBase
    End Class
End Namespace
