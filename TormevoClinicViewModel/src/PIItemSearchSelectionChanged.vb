' Payload class and aggregator event that carry an item ID together with its checked state.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class PIItemSearchSelectionEventData
    Public ItemID As Integer
    Public IsChecked As Boolean
End Class
Public Class PIItemSearchSelectionChanged
    Inherits CompositePresentationEvent(Of PIItemSearchSelectionEventData)
End Class
