Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Audit Data Sources lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditDataSources
        Inherits LookupBase
    End Class
End Namespace
