Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>
''' Payload is typed as Object, so subscribers must cast it themselves.
''' </summary>
Public Class FoodBenefitsIssueSelectionChangeEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

Public Class AttendeesSelectionChangeEvent
    Inherits CompositePresentationEvent(Of Object)
End Class
