' Defines a Prism event-aggregator event type whose publishers send subscribers an Integer
' payload.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class PregOutcomeControllinkButtonClicked
    Inherits CompositePresentationEvent(Of Integer)

End Class
