' Aggregator event that AltQtyFoodListVM publishes, with a Nothing payload, when quantities
' change.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class AltQtyFoodListSetPageDirtyEvent
    Inherits CompositePresentationEvent(Of Object)
End Class
