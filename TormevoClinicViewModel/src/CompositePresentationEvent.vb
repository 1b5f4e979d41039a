' Defines two composite presentation events: one carries an observable collection of report
' results, the other an untyped payload.
Imports System.Collections.ObjectModel

Public Class SeriesSourceUpdatedEvent
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of ObservableCollection(Of ReportResults))
End Class

Public Class LocalAgencyAndClinicAnalysisVMUnloadingEvent
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)

End Class
