' Declares a Prism composite presentation event whose payload is an untyped Object.
Imports Microsoft.Practices.Composite.Presentation.Events
Public Class AlternateFundingSourceIssuanceUpdateEvent
    Inherits CompositePresentationEvent(Of Object)
End Class
