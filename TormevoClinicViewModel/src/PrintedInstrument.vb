''' <summary>
''' Pairs an instrument with its page position and the PCL bytes printed there. A Nothing instrument
''' marks the slot void.
''' </summary>
Public Class PrintedInstrument

    Public Property Instrument As Instrument

    Public Property PrintedPosition As PrintedInstrumentPosition

    Public Property IsVoid As Boolean

    Public Property PclData As Byte()

    Public Sub New(ByVal instrument As Instrument, ByRef position As PrintedInstrumentPosition)
        Me.Instrument = instrument
        If instrument Is Nothing Then
            IsVoid = True
        End If
        Me.PrintedPosition = position

    End Sub

End Class
