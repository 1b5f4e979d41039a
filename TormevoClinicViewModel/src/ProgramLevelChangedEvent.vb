Imports Tormevo.Framework.ViewModel.Current
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Microsoft.Practices.Composite.Events

''' <summary>
''' Program level changed composite presentation event
''' </summary>
Public Class ProgramLevelChangedEvent
  Inherits CompositePresentationEvent(Of Object)
End Class
