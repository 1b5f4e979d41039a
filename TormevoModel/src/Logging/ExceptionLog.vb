Namespace Tormevo.Logging
    ''' <summary>
    ''' A log entry for a caught exception. LogSaver fills in the notes (machine and stack trace)
    ''' when the caller left them empty.
    ''' </summary>
    <Serializable>
    Public Class ExceptionLog
        Inherits LogBase

        Public Property Exception As Exception

        ''' <summary>Logs a caught exception under that title in the Windows event log.</summary>
        Public Shared Sub AddEntry(Title As String, ex As Exception)
            Framework.WindowsEventLog.WriteErrorEntry(Title & ": " & ex.ToString())
        End Sub
    End Class
End Namespace
