Imports Tormevo.Framework.ViewModel.Current
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Microsoft.Practices.Composite.Events

''' <summary>
''' Program level Display Levels Code changed composite presentation event
''' </summary>
Public Class ProgramLevelDisplayLevelsCodeChangedEvent
  Inherits CompositePresentationEvent(Of Object)
End Class
