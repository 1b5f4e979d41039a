' Composite presentation event whose payload is a ForecastComponentHelper, published and
' subscribed through an aggregator.
Imports Microsoft.Practices.Composite.Presentation.Events


Public Class ForecastComponentSelectionChangedEvent : Inherits CompositePresentationEvent(Of ForecastComponentHelper)

End Class
