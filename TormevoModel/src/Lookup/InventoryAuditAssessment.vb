Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Audit Assessment lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditAssessment
        Inherits LookupBase
    End Class
End Namespace
