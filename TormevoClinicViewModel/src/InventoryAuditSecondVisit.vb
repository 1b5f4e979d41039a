''' <summary>
''' Screen for the second visit of an inventory audit: the quantities, prices and unredeemed food instruments counted again on each line. It works on the same audit as the screen that opened it.
''' </summary>
Public Class InventoryAuditSecondVisit
    Inherits InventoryAuditVM

    Public Sub New(ByVal InventoryAudit As InventoryAuditVM)
        MyBase.New(InventoryAudit)
    End Sub

End Class
