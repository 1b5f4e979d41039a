' Declares a composite presentation event whose payload is an Object.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class LinkChildToWomanShowPopUpChangedCHildHealth
    Inherits CompositePresentationEvent(Of Object)
End Class
