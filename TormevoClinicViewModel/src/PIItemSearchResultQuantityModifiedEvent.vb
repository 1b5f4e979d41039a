' Aggregator event published with True whenever an item's QuantityToModify is set.
Imports Microsoft.Practices.Composite.Presentation.Events


Public Class PIItemSearchResultQuantityModifiedEvent
    Inherits CompositePresentationEvent(Of Boolean)
End Class
