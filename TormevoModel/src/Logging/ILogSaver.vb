Namespace Tormevo.Logging
    ''' <summary>
    ''' Stores log entries; the view models' LogSaver sends them to the logging service.
    ''' </summary>
    Public Interface ILogSaver
        Sub Save(ByVal Log As ILogBase)
    End Interface
End Namespace
