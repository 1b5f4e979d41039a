''' <summary>
''' Provides helper functions to log information to the Windows Event Log
''' called Tormevo.
''' </summary>
Public Class WindowsEventLog
    ''' <summary>
    ''' The log name and the default source share one value. The one-argument overloads write under
    ''' this source, while the overloads taking Source write into the same log under the caller's
    ''' name.
    ''' </summary>
    Public Const c_LogName As String = "Tormevo"
    Public Const c_LogSource As String = "Tormevo"

    ''' <summary>
    ''' The public overloads differ only in EntryType and in whether a caller-chosen Source replaces
    ''' c_LogSource.
    ''' </summary>
    Public Shared Sub WriteErrorEntry(ByVal Description As String)
        WriteLogEntry(Description, EventLogEntryType.Error)
    End Sub
    Public Shared Sub WriteErrorEntry(ByVal Description As String, _
        ByVal Source As String)
        WriteLogEntry(Description, EventLogEntryType.Error, Source)
    End Sub

    Public Shared Sub WriteInformationEntry(ByVal Description As String)
        WriteLogEntry(Description, EventLogEntryType.Information)
    End Sub
    Public Shared Sub WriteInformationEntry(ByVal Description As String, _
        ByVal Source As String)
        WriteLogEntry(Description, EventLogEntryType.Information, Source)
    End Sub

    Public Shared Sub WriteWarningEntry(ByVal Description As String)
        WriteLogEntry(Description, EventLogEntryType.Warning)
    End Sub
    Public Shared Sub WriteWarningEntry(ByVal Description As String, _
        ByVal Source As String)
        WriteLogEntry(Description, EventLogEntryType.Warning, Source)
    End Sub

    Public Shared Sub WriteSuccessAuditEntry(ByVal Description As String)
        WriteLogEntry(Description, EventLogEntryType.SuccessAudit)
    End Sub
    Public Shared Sub WriteSuccessAuditEntry(ByVal Description As String, _
        ByVal Source As String)
        WriteLogEntry(Description, EventLogEntryType.SuccessAudit, Source)
    End Sub

    Public Shared Sub WriteFailureAuditEntry(ByVal Description As String)
        WriteLogEntry(Description, EventLogEntryType.FailureAudit)
    End Sub
    Public Shared Sub WriteFailureAuditEntry(ByVal Description As String, _
        ByVal Source As String)
        WriteLogEntry(Description, EventLogEntryType.FailureAudit, Source)
    End Sub

    ''' <summary>
    ''' Opens the Tormevo log on the local machine ("."), writes one entry and disposes the handle.
    ''' If the source is not yet registered, WriteEntry tries to create it, which usually needs
    ''' administrative rights. That failure and any other are swallowed, so logging never throws
    ''' into the caller.
    ''' </summary>
    Private Shared Sub WriteLogEntry(ByVal Description As String, _
        ByVal EntryType As EventLogEntryType)
        Try
            Using elog As New EventLog(c_LogName, ".")
                elog.Source = c_LogSource
                elog.WriteEntry(Description, EntryType)
                elog.Close()
            End Using
        Catch ex As Exception
            'ignore exception
        End Try
    End Sub

    ''' <summary>
    ''' Works like the overload above, but with a caller-chosen Source. A new source name is
    ''' registered against the Tormevo log on its first write, and its failures are swallowed in the
    ''' same way.
    ''' </summary>
    Private Shared Sub WriteLogEntry(ByVal Description As String, _
        ByVal EntryType As EventLogEntryType, _
        ByVal Source As String)
        Try
            Using elog As New EventLog(c_LogName, ".")
                ' The source must be set before WriteEntry, because that call requires one.
                elog.Source = Source
                elog.WriteEntry(Description, EntryType)
                elog.Close()
            End Using
        Catch ex As Exception
            'ignore exception
        End Try
    End Sub
End Class
