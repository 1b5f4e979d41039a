Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>An out-of-order pending-list entry was saved (no payload: the entry is the popup's PendingList).</summary>
Public Class OnOutofOrderSaveEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

''' <summary>A pending-list entry was removed; the payload is its appointment's name.</summary>
Public Class OnRemoveFromListEvent
    Inherits CompositePresentationEvent(Of String)
End Class

''' <summary>The pending list was cleared (the cleared entries are the popup's PendingListModel).</summary>
Public Class OnClearListEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

''' <summary>The pending-list reason popup closed after its cancel question was answered Yes or No.</summary>
Public Class CancelYesCommandEvent
    Inherits CompositePresentationEvent(Of Object)
End Class
