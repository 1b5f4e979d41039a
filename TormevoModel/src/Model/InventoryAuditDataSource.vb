Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the inventory audit data sources (the InventoryAuditDataSources lookup): where an audit's
    ''' prices come from. A price survey source needs the vendor's active price survey.
    ''' </summary>
    Public Enum InventoryAuditDataSource
        PriceSurvey = 1
    End Enum

End Namespace
