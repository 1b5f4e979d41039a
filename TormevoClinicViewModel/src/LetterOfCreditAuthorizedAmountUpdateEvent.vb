' Declares a Prism composite presentation event whose subscribers receive an untyped Object
' payload.
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class LetterOfCreditAuthorizedAmountUpdateEvent
    Inherits CompositePresentationEvent(Of Object)
End Class
