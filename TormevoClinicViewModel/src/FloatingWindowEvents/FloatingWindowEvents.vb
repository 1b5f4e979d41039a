Imports Microsoft.Practices.Composite.Presentation.Events

Namespace FloatingWindowEvents
''' <summary>
''' Event for catching binding error for floating window
''' </summary>
Public Class BindingErrorEvent : Inherits CompositePresentationEvent(Of String)

End Class

''' <summary>
''' Prism aggregator event for floating windows; its payload is a Boolean.
''' </summary>
Public Class RefreshPage : Inherits CompositePresentationEvent(Of Boolean)

End Class
End Namespace
