''' <summary>
''' Holds one instrument's type, group, instrument, account and routing numbers, plus a free-form
''' map of extra string fields.
''' </summary>
Public Class Instrument
    Public Property InstrumentType As InstrumentType
    Public Property GroupId As Integer
    Public Property InstrumentNumber As String

    Public Property AccountNumber As String

    Public Property RoutingNumber As String
    Public Property Fields As Dictionary(Of String, String)
End Class
