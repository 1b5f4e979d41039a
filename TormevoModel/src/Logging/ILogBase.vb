Namespace Tormevo.Logging
    ''' <summary>
    ''' A log entry that an <see cref="ILogSaver"/> can store.
    ''' </summary>
    Public Interface ILogBase
        Property Title As String
    End Interface
End Namespace
