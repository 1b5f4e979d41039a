Namespace Tormevo.Model

    ''' <summary>
    ''' Food instruments preview: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodInstrumentsPreview

        Public Property AppPermissionCode As Integer
        Public Property FoodInstrumentIssuanceSummaryList As String
        Public Property IsExpanded As Boolean
        Public Property ShowPopup As Boolean

    End Class

End Namespace
