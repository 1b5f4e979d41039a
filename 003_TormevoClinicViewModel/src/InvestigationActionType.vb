''' <summary>
''' The kinds of action taken in a vendor investigation.
''' </summary>
Public Enum InvestigationActionType

    InventoryAudit = 1
    ComplianceBuy = 2
End Enum
