Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Transfer Request Status lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryTransferRequestStatus
        Inherits LookupBase
    End Class
End Namespace
