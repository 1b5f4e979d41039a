''' <summary>
''' Four printable document kinds numbered 0 to 3 in the order declared.
''' </summary>
Public Enum PrintDocumentTypes
    MonitoringVisit
    PriceSurvey
    InventorySurvey
    OutOfStateTransfer
End Enum
