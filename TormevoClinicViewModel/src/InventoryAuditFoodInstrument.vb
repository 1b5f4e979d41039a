''' <summary>
''' Screen for the food instruments redeemed at the vendor for the audited lines. It works on the same audit as the screen that opened it.
''' </summary>
Public Class InventoryAuditFoodInstrument
    Inherits InventoryAuditVM

    Public Sub New(ByVal InventoryAudit As InventoryAuditVM)
        MyBase.New(InventoryAudit)
    End Sub

End Class
