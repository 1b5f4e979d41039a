Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>
''' Published (with no payload) whenever a field of a vendor representative is edited, so the
''' screens holding the representative can mark themselves dirty.
''' </summary>
Public Class VendorRepresentativeUpdatedProperty
    Inherits CompositePresentationEvent(Of Object)
End Class
