' Event with an Object payload, published to flag the page as dirty.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class FoodListSetPageDirtyEvent
    Inherits CompositePresentationEvent(Of Object)
End Class
