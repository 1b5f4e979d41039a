Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Audit Price Factor Levels lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditPriceFactorLevels
        Inherits LookupBase
    End Class
End Namespace
