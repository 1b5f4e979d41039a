''' <summary>
''' The forecast component selected on the forecast components screen
''' (payload of ForecastComponentSelectionChangedEvent).
''' </summary>
Public Class ForecastComponentHelper
End Class
