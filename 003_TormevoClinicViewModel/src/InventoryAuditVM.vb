''' <summary>
''' Base of the inventory audit screens (the audit and its invoices): the audit being worked on,
''' which the child screens share.
''' </summary>
Public Class InventoryAuditVM
    Inherits AuditedViewModelBase(Of Model.InventoryAudit)
        Public Property FormulaSuppliers As List(Of Object)

        Public Property GrocerySuppliers As List(Of Object)
End Class
