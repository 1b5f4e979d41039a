''' <summary>
''' Published when an agency's or clinic's amount of a fund allocation is changed; the payload is
''' the new amount, in whole dollars.
''' </summary>
Public Class FundAllocationAmountUpdateEvent
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Integer)
End Class
