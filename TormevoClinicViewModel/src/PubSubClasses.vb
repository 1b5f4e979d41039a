' Declares composite presentation events, each published and subscribed with a
' Model.PendingManualFI payload, for loosely coupled view-model messaging.
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Framework
Imports Tormevo.Utility.Contracts
Imports Tormevo.Utility
Imports Tormevo.Clinic.Business
Imports Tormevo.Common.Business


Public Class PendingManualFoodInstrumentUpdateEvent
    Inherits CompositePresentationEvent(Of Model.PendingManualFI)
End Class

Public Class DyadParticipantDetailsUpdateEvent
    Inherits CompositePresentationEvent(Of Model.PendingManualFI)
End Class
