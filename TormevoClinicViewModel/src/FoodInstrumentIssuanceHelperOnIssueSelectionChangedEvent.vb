''' <summary>
''' Prism pub/sub event: an individual's food instrument issuance was selected or cleared;
''' subscribers receive the individual's ID.
''' </summary>
Public Class FoodInstrumentIssuanceHelperOnIssueSelectionChangedEvent : Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Integer)

End Class
