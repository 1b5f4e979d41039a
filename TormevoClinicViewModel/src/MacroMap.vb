''' <summary>
''' Ties a printer tray, instrument type and instrument count to a macro identifier.
''' </summary>
Public Class MacroMap
    Public Property Tray As PrinterTray
    Public Property InstrumentType As InstrumentType
    Public Property NumberOfInstruments As Integer

    Public Property MacroId As String
End Class
