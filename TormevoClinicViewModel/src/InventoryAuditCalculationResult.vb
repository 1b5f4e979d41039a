''' <summary>
''' Screen for the results calculated on the audit's lines: totals, net amounts and over-redemption. It works on the same audit as the screen that opened it.
''' </summary>
Public Class InventoryAuditCalculationResult
    Inherits InventoryAuditVM

    Public Sub New(ByVal InventoryAudit As InventoryAuditVM)
        MyBase.New(InventoryAudit)
    End Sub

End Class
