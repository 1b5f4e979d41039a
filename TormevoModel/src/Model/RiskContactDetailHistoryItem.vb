Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Contact Detail History Item record, as the view models read it.
    ''' </summary>
    Public Class RiskContactDetailHistoryItem
    End Class
End Namespace
