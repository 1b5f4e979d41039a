''' <summary>
''' Adds a read-only TimeSpan Duration on top of IDuration.
''' </summary>
Public Interface ITimeDuration
    Inherits IDuration
    ReadOnly Property Duration As TimeSpan
End Interface
