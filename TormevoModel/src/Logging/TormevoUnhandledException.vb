Namespace Tormevo.Logging.Logs
    ''' <summary>
    ''' Log entry for an exception nobody handled. Log writes it and hands back the short ID the
    ''' error screen shows ("Error ID: ..."); LogSaver's fall-back writes ExceptionMessage and the
    ''' stack trace.
    ''' </summary>
    <Serializable>
    Public Class TormevoUnhandledException
        Inherits ExceptionLog

        Public Property ExceptionMessage As String
        Public Property Signature As String
        Public Property NavModule As NavModules

        Public Shared Function Log(ex As Exception, Optional NavModule As NavModules = NavModules.None) As String
            Return Write(New TormevoUnhandledException(), "Unhandled Exception", ex, NavModule)
        End Function

        ''' <summary>Fills the entry, writes it to the Windows event log and returns its 8-character ID.</summary>
        Protected Shared Function Write(Entry As TormevoUnhandledException, Title As String, ex As Exception, NavModule As NavModules) As String
            Entry.Signature = Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
            Entry.Title = Title
            Entry.Exception = ex
            Entry.ExceptionMessage = ex.Message
            Entry.NavModule = NavModule
            Framework.WindowsEventLog.WriteErrorEntry(String.Format("{0} {1} ({2}): {3}", Title, Entry.Signature, NavModule, ex))
            Return Entry.Signature
        End Function
    End Class

    ''' <summary>Log entry for a failure to reach a service or the database.</summary>
    <Serializable>
    Public Class TormevoConnectionException
        Inherits TormevoUnhandledException

        Public Shared Shadows Function Log(ex As Exception, Optional NavModule As NavModules = NavModules.None) As String
            Return Write(New TormevoConnectionException(), "Connection Exception", ex, NavModule)
        End Function
    End Class
End Namespace
