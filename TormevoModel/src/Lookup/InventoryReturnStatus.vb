Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Return Status lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryReturnStatus
        Inherits LookupBase
    End Class
End Namespace
