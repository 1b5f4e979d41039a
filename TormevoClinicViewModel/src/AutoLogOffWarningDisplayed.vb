' Event-aggregator event type carrying a Boolean payload; it adds no members.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class AutoLogOffWarningDisplayed
    Inherits CompositePresentationEvent(Of Boolean)
End Class
