' Event-aggregator event type carrying an Object payload; it adds no members.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class AutoLogOffWarningClosed
    Inherits CompositePresentationEvent(Of Object)
End Class
