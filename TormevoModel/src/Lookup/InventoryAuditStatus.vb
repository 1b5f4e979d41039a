Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Audit Status lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditStatus
        Inherits LookupBase
    End Class
End Namespace
