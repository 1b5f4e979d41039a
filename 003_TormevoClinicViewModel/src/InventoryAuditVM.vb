''' <summary>
''' Base of the inventory audit screens (the audit and its invoices): the audit being worked on,
''' which the child screens share.
''' </summary>
Public Class InventoryAuditVM
    Inherits AuditedViewModelBase(Of Model.InventoryAudit)
End Class
