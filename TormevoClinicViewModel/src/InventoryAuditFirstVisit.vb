''' <summary>
''' Screen for the first visit of an inventory audit: the shelf and storage quantities, prices and unredeemed food instruments counted on each line. It works on the same audit as the screen that opened it.
''' </summary>
Public Class InventoryAuditFirstVisit
    Inherits InventoryAuditVM

    Public Sub New(ByVal InventoryAudit As InventoryAuditVM)
        MyBase.New(InventoryAudit)
    End Sub

End Class
