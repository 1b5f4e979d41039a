''' <summary>
''' The kinds of action taken in a vendor investigation.
''' </summary>
Public Enum InvestigationActionType

    <Framework.Attributes.StringEnumValue("Inventory Audit")> InventoryAudit = 1
    <Framework.Attributes.StringEnumValue("Compliance Buy")> ComplianceBuy = 2
End Enum
