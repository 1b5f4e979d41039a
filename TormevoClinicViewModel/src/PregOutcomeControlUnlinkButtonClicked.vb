' A distinct Prism event type with an Integer payload, so subscribers can tell it apart from the
' link event by type.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class PregOutcomeControlUnlinkButtonClicked
    Inherits CompositePresentationEvent(Of Integer)

End Class
