' Runs SQL Server database backups and restores on background threads and reports progress and
' messages through events. Each class keeps its settings in fields, and the property setters
' ignore changes while Running is true. BeginBackup or BeginRestore checks the connection
' settings, marks the object running and starts a worker thread. The worker opens one connection
' to run the BACKUP or RESTORE statement asynchronously and reads that session's id. It then polls
' a second connection about every 100 ms for the request's percent_complete and watches a stop
' flag set by EndBackup. Callers either handle the Finished event or wait in BlockUntilFinished.
Imports System.Data.SqlClient
Imports System.Threading

Namespace Database.MsSql
''' <summary>
''' Container only: it holds the backup and restore classes and has no members of its own.
''' </summary>
Public Class DatabaseMaintenance

    ''' <summary>
    ''' Backs up one database to a disk file. An instance runs at most one backup, because its
    ''' worker thread object is created once with the instance and a .NET Thread cannot be started a
    ''' second time.
    ''' </summary>
    Public Class MsSqlDbBackup

        ''' <summary>
        ''' Nothing makes the worker build a timestamped file name; any other value, including an
        ''' empty string, goes to the server unchanged.
        ''' </summary>
        Dim m_BackupFileName As String = Nothing
        ''' <summary>
        ''' Compression is requested only when this is set, the server major version is 10 or more
        ''' and the engine edition query returns 2 or 3.
        ''' </summary>
        Dim m_Compression As Boolean = True
        Dim m_ConnectionString As String
        ''' <summary>
        ''' Adds COPY_ONLY to the statement, but only on servers whose major version is 10 or more.
        ''' </summary>
        Dim m_CopyOnly As Boolean = True
        Dim m_Database As String
        ''' <summary>
        ''' Stop flag written by EndBackup on the caller's thread and read by the worker's polling
        ''' loop; BeginBackup clears it before starting.
        ''' </summary>
        Dim m_KillProcess As Boolean = False
        ''' <summary>
        ''' Created together with the instance and bound to ProcessSqlBackup, so BeginBackup only
        ''' has to start it.
        ''' </summary>
        Dim m_ThreadProcess As New Threading.Thread(AddressOf ProcessSqlBackup)
        ''' <summary>
        ''' True from BeginBackup until the worker finishes or fails; the public setters refuse
        ''' changes while it is set.
        ''' </summary>
        Dim m_Running As Boolean

        ''' <summary>
        ''' All three events are raised on the worker thread, so handlers that touch UI controls
        ''' must marshal back to their own thread.
        ''' </summary>
        Public Event BackupFinished As EventHandler
        Public Event BackupMessage As EventHandler(Of BackupMessageEventArgs)
        Public Event BackupProgress As EventHandler(Of BackupProgressEventArgs)

        ''' <summary>
        ''' The database argument is stored after the ConnectionString setter runs, so it overrides
        ''' the Initial Catalog that setter copies from the string.
        ''' </summary>
        Public Sub New(ByVal connectionString As String, ByVal database As String)

            Me.ConnectionString = connectionString
            m_Database = database

        End Sub

        ''' <summary>
        ''' Takes the database name from the connection string's Initial Catalog; if the string
        ''' names none, Database stays empty and BeginBackup throws until Database is set.
        ''' </summary>
        Public Sub New(ByVal connectionString As String)

            Me.ConnectionString = connectionString

        End Sub

        Public Property BackupFileName As String
            Get
                Return m_BackupFileName
            End Get
            Set(value As String)

                ' Ignored silently while a backup runs, like the other public setters, so the
                ' worker sees the settings that were in place at start.
                If Running = False Then m_BackupFileName = value

            End Set
        End Property

        Public Property Compression As Boolean
            Get
                Return m_Compression
            End Get
            Set(value As Boolean)

                If Running = False Then m_Compression = value

            End Set
        End Property

        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)

                If Running = False Then

                    Try

                        ' Parsing normalises the string; if the value cannot be parsed, the
                        ' exception is swallowed and both the old connection string and the old
                        ' database are kept.
                        Dim builder As New SqlConnectionStringBuilder(value)
                        ' Overwrites any database set earlier with the string's Initial Catalog,
                        ' which is empty when the string names none.
                        m_Database = builder.InitialCatalog
                        m_ConnectionString = builder.ConnectionString

                    Catch

                    End Try

                End If

            End Set
        End Property

        Public Property CopyOnly As Boolean
            Get
                Return m_CopyOnly
            End Get
            Set(value As Boolean)

                If Running = False Then m_CopyOnly = value

            End Set
        End Property

        Public Property Database As String
            Get
                Return m_Database
            End Get
            Set(value As String)

                ' Setting Database after ConnectionString is the way to target a database other
                ' than the string's Initial Catalog.
                If Running = False Then m_Database = value

            End Set
        End Property

        ''' <summary>
        ''' BeginBackup sets this to True before the thread starts, so a BlockUntilFinished call
        ''' made right after BeginBackup does not return early.
        ''' </summary>
        Public Property Running As Boolean
            Get
                Return m_Running
            End Get
            Private Set(Value As Boolean)

                m_Running = Value

            End Set
        End Property

        Public Sub BeginBackup()

            ' In Visual Basic a Nothing string equals "", so this also rejects fields that were
            ' never assigned.
            If m_Database = "" OrElse m_ConnectionString = "" Then Throw New Exception("Connection is not initialized.")

            Me.Running = True
            m_KillProcess = False
            ' A second BeginBackup call on the same instance makes Thread.Start throw, because
            ' this thread has already been started.
            m_ThreadProcess.Start()

        End Sub

        ''' <summary>
        ''' Polls Running every 500 ms on the calling thread; calling it from a UI thread freezes
        ''' that thread until the worker ends.
        ''' </summary>
        Public Sub BlockUntilFinished()

            If Me.Running = False Then Exit Sub

            Do While Me.Running
                System.Threading.Thread.Sleep(500)
            Loop

        End Sub

        ''' <summary>
        ''' Only sets the flag and returns at once. The worker notices it on its next poll, roughly
        ''' 100 ms later plus the time a status query takes.
        ''' </summary>
        Public Sub EndBackup()
            m_KillProcess = True
        End Sub

        ''' <summary>
        ''' Running is cleared before the events fire, so handlers already see the object as idle
        ''' and may change its properties. The message carries Error = True and the exception, which
        ''' can be Nothing.
        ''' </summary>
        Private Sub BackupFailed(ByVal message As String, ByVal e As Exception)

            Me.Running = False
            RaiseEvent BackupMessage(Me, New BackupMessageEventArgs(message, True, e))
            RaiseEvent BackupFinished(Me, EventArgs.Empty)

        End Sub


        Private Sub ProcessSqlRestore()

            Me.Running = True

            'Check if there's a thread name

            If Threading.Thread.CurrentThread.Name = "" Then Threading.Thread.CurrentThread.Name = "SQL Restore"

            Using sqlCon As New SqlConnection

                'We need to open the connection to execute the backup command

                Dim canCommit As Boolean = True
                Dim builder As New SqlConnectionStringBuilder(m_ConnectionString)
                builder.AsynchronousProcessing = True
                If builder.ApplicationName = "" Then builder.ApplicationName = "SQL Restore"
                sqlCon.ConnectionString = builder.ConnectionString
                AddHandler sqlCon.InfoMessage, Sub(sender As Object, e As SqlInfoMessageEventArgs) RaiseEvent BackupMessage(Me, New BackupMessageEventArgs(e.Message))

                Try

                    sqlCon.Open()

                Catch ex As SqlException

                    BackupFailed("SqlConnection could not open.", ex)

                    Exit Sub

                End Try

                If sqlCon.State <> ConnectionState.Open Then

                    BackupFailed("SqlConnection could not open.", Nothing)

                    Exit Sub

                End If

                Dim options As New List(Of String)
                Dim spId As Short = 0

                Using command As New SqlCommand

                    command.Connection = sqlCon
                    command.CommandText = "SELECT @@SPID"

                    Try

                        spId = CShort(command.ExecuteScalar)

                    Catch ex As SqlException

                    Catch ex As InvalidOperationException

                    End Try

                    Dim serverVersion = sqlCon.ServerVersion.Split(".")(0)
                    Dim version As Integer

                    If Integer.TryParse(serverVersion, version) Then

                        If m_CopyOnly AndAlso version >= 10 Then options.Add("COPY_ONLY")

                        If m_Compression AndAlso version >= 10 Then

                            'Check if we're the Enterprise edition
                            command.CommandText = "SELECT SERVERPROPERTY('EngineEdition')"
                            Dim edition As Integer = 0

                            Try

                                edition = CType(command.ExecuteScalar, Integer)

                                If (Compression = True) AndAlso (edition = 2 OrElse edition = 3) Then options.Add("COMPRESSION")

                            Catch ex As SqlException

                                RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Unable to check for Engine Edition."))

                            End Try

                        End If

                    End If

                    Dim optionString As String
                    If options.Count > 0 Then
                        optionString = " WITH " + String.Join(", ", options.ToArray)
                    Else
                        optionString = ""
                    End If

                    Dim filename As String

                    If m_BackupFileName Is Nothing Then
                        filename = String.Format("{0}_{1}.bak", m_Database, DateTime.Now.ToString("yyyyMMddHHmm"))
                    Else
                        filename = m_BackupFileName
                    End If

                    command.CommandText = String.Format("RESTORE DATABASE @database FROM DISK = @filename {0}", optionString)
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue("@database", m_Database)
                    command.Parameters.AddWithValue("@filename", filename)

                    Dim processCompleted As Boolean = True

                    Using sqlConStatus As New SqlConnection(sqlCon.ConnectionString)

                        Dim canConnect As Boolean = True

                        If spId = 0 Then

                            canConnect = False

                        Else

                            Try

                                sqlConStatus.Open()

                            Catch ex As SqlException

                                canConnect = False
                                RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Unable to monitor restore status, second connection failed. Will attempt to continue with restore without progress bar.", False, ex))

                            End Try

                        End If

                        Dim asyncComplete As IAsyncResult

                        Try

                            asyncComplete = command.BeginExecuteNonQuery()

                            Do Until asyncComplete.IsCompleted

                                Using statusCommand As New SqlCommand("SELECT percent_complete FROM sys.dm_exec_requests WHERE session_id = @SID", sqlConStatus)

                                    statusCommand.Parameters.AddWithValue("@SID", spId)

                                    If m_KillProcess AndAlso canConnect Then

                                        RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Restore process is exiting due to user request."))
                                        statusCommand.CommandText = "KILL @SID"
                                        statusCommand.BeginExecuteNonQuery()
                                        Exit Do

                                    ElseIf m_KillProcess Then

                                        RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Restore process is exiting due to user request."))
                                        RaiseEvent BackupFinished(Me, EventArgs.Empty)
                                        Me.Running = False
                                        Exit Sub

                                    Else

                                        If canConnect Then

                                            Try

                                                Dim result As Single = statusCommand.ExecuteScalar
                                                RaiseEvent BackupProgress(Me, New BackupProgressEventArgs(result))

                                            Catch ex As Exception

                                                'Squelch exceptions
                                            End Try

                                        End If

                                    End If

                                End Using

                                System.Threading.Thread.Sleep(100)

                            Loop

                            processCompleted = False

                        Catch ex As SqlException

                            BackupFailed("Restore operation encountered a SQL exception", ex)
                            sqlCon.Close()
                            Exit Sub

                        End Try

                    End Using

                End Using

            End Using

            RaiseEvent BackupFinished(Me, EventArgs.Empty)
            Me.Running = False

        End Sub


        ''' <summary>
        ''' Worker body: opens the main connection, reads its session id and builds the WITH options
        ''' from the server version and edition. It then starts BACKUP asynchronously and polls
        ''' progress on a second connection until the command completes, fails or a stop is
        ''' requested. Normal completion, a stop request and a caught SqlException each end with one
        ''' BackupFinished.
        ''' </summary>
        Private Sub ProcessSqlBackup()

            Me.Running = True

            'Check if there's a thread name

            If Threading.Thread.CurrentThread.Name = "" Then Threading.Thread.CurrentThread.Name = "SQL Backup"

            Using sqlCon As New SqlConnection

                'We need to open the connection to execute the backup command

                Dim canCommit As Boolean = True
                ' Works on a copy of the stored string, so the changes below apply only to the
                ' worker's connections and not to ConnectionString.
                Dim builder As New SqlConnectionStringBuilder(m_ConnectionString)
                ' Asynchronous Processing is turned on so that BeginExecuteNonQuery is allowed on
                ' this connection.
                builder.AsynchronousProcessing = True
                ' Names the session for server-side monitoring only when the caller gave no
                ' application name.
                If builder.ApplicationName = "" Then builder.ApplicationName = "SQL Backup"
                sqlCon.ConnectionString = builder.ConnectionString
                ' Forwards server informational messages, such as the page counts printed during a
                ' backup, as BackupMessage events with Error = False.
                AddHandler sqlCon.InfoMessage, Sub(sender As Object, e As SqlInfoMessageEventArgs) RaiseEvent BackupMessage(Me, New BackupMessageEventArgs(e.Message))

                Try

                    ' A failed open is reported through BackupFailed and ends the thread before
                    ' any command is built.
                    sqlCon.Open()

                Catch ex As SqlException

                    BackupFailed("SqlConnection could not open.", ex)

                    Exit Sub

                End Try

                ' Covers an open that returned without throwing but left the connection closed.
                If sqlCon.State <> ConnectionState.Open Then

                    BackupFailed("SqlConnection could not open.", Nothing)

                    Exit Sub

                End If

                Dim options As New List(Of String)
                ' Stays 0 when the session id cannot be read; a value of 0 later turns off
                ' progress polling and the server-side KILL.
                Dim spId As Short = 0

                Using command As New SqlCommand

                    command.Connection = sqlCon
                    command.CommandText = "SELECT @@SPID"

                    Try

                        ' The status connection filters sys.dm_exec_requests on this session's id.
                        ' Read errors are swallowed and leave spId at 0.
                        spId = CShort(command.ExecuteScalar)

                    Catch ex As SqlException

                    Catch ex As InvalidOperationException

                    End Try

                    ' Major version is the text before the first dot of ServerVersion. For
                    ' example, "10.50.1600" gives 10 and enables the options below, while
                    ' "9.00.5000" gives 9 and adds none. Non-numeric text adds no options.
                    Dim serverVersion = sqlCon.ServerVersion.Split(".")(0)
                    Dim version As Integer

                    If Integer.TryParse(serverVersion, version) Then

                        If m_CopyOnly AndAlso version >= 10 Then options.Add("COPY_ONLY")

                        ' The edition query reuses the same command object, whose text is replaced
                        ' again before the BACKUP runs.
                        If m_Compression AndAlso version >= 10 Then

                            'Check if we're the Enterprise edition
                            command.CommandText = "SELECT SERVERPROPERTY('EngineEdition')"
                            Dim edition As Integer = 0

                            Try

                                edition = CType(command.ExecuteScalar, Integer)

                                ' Only edition values 2 or 3 add COMPRESSION; a failed edition
                                ' query just sends a message, and the backup continues
                                ' uncompressed.
                                If (Compression = True) AndAlso (edition = 2 OrElse edition = 3) Then options.Add("COMPRESSION")

                            Catch ex As SqlException

                                RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Unable to check for Engine Edition."))

                            End Try

                        End If

                    End If

                    ' Example: both options chosen gives " WITH COPY_ONLY, COMPRESSION"; none
                    ' gives an empty string, so the statement ends after the file parameter.
                    Dim optionString As String
                    If options.Count > 0 Then
                        optionString = " WITH " + String.Join(", ", options.ToArray)
                    Else
                        optionString = ""
                    End If

                    Dim filename As String

                    ' Default name: database name, an underscore, a twelve-digit local timestamp
                    ' down to the minute, then .bak. The path is interpreted on the SQL Server
                    ' machine, not on the client.
                    If m_BackupFileName Is Nothing Then
                        filename = String.Format("{0}_{1}.bak", m_Database, DateTime.Now.ToString("yyyyMMddHHmm"))
                    Else
                        filename = m_BackupFileName
                    End If

                    ' Database and file are passed as parameters, which T-SQL BACKUP accepts as
                    ' variables; only the fixed option keywords are formatted into the text.
                    command.CommandText = String.Format("BACKUP DATABASE @database TO DISK = @filename {0}", optionString)
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue("@database", m_Database)
                    command.Parameters.AddWithValue("@filename", filename)

                    Dim processCompleted As Boolean = True

                    ' Second connection with the same settings, used only to read progress and
                    ' send KILL while the main connection is busy with the backup.
                    Using sqlConStatus As New SqlConnection(sqlCon.ConnectionString)

                        Dim canConnect As Boolean = True

                        ' Without a session id there is nothing to filter on, so the status
                        ' connection is never opened.
                        If spId = 0 Then

                            canConnect = False

                        Else

                            Try

                                ' If this open fails the backup still runs; the warning is a
                                ' BackupMessage with Error = False but with the exception
                                ' attached.
                                sqlConStatus.Open()

                            Catch ex As SqlException

                                canConnect = False
                                RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Unable to monitor backup status, second connection failed. Will attempt to continue with backup without progress bar.", False, ex))

                            End Try

                        End If

                        Dim asyncComplete As IAsyncResult

                        Try

                            ' Starts the backup without blocking this thread, so the loop below
                            ' can poll and react to EndBackup while it runs.
                            asyncComplete = command.BeginExecuteNonQuery()

                            Do Until asyncComplete.IsCompleted

                                ' A new status command is built on each pass and disposed at the
                                ' end of it. It reads percent_complete for the main session's
                                ' current request.
                                Using statusCommand As New SqlCommand("SELECT percent_complete FROM sys.dm_exec_requests WHERE session_id = @SID", sqlConStatus)

                                    statusCommand.Parameters.AddWithValue("@SID", spId)

                                    ' Stop with a working status connection: the loop exits and
                                    ' the normal ending follows, raising BackupFinished once.
                                    If m_KillProcess AndAlso canConnect Then

                                        RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Backup process is exiting due to user request."))
                                        ' KILL for the main session's id is sent asynchronously on
                                        ' the status connection, and the loop leaves without
                                        ' waiting for it.
                                        statusCommand.CommandText = "KILL @SID"
                                        statusCommand.BeginExecuteNonQuery()
                                        Exit Do

                                    ElseIf m_KillProcess Then

                                        ' Stop without a status connection: nothing is sent to the
                                        ' server. The worker reports, raises BackupFinished before
                                        ' clearing Running, and returns; the Using blocks dispose
                                        ' both connections.
                                        RaiseEvent BackupMessage(Me, New BackupMessageEventArgs("Backup process is exiting due to user request."))
                                        RaiseEvent BackupFinished(Me, EventArgs.Empty)
                                        Me.Running = False
                                        Exit Sub

                                    Else

                                        If canConnect Then

                                            Try

                                                ' Progress reading, e.g. 42.5 when the server
                                                ' reports 42.5 percent. Any error from the query or
                                                ' the conversion is swallowed, so that pass simply
                                                ' raises no progress event.
                                                Dim result As Single = statusCommand.ExecuteScalar
                                                RaiseEvent BackupProgress(Me, New BackupProgressEventArgs(result))

                                            Catch ex As Exception

                                                'Squelch exceptions
                                            End Try

                                        End If

                                    End If

                                End Using

                                ' Pause between polls that keeps the status queries light and sets
                                ' how quickly a stop request is noticed.
                                System.Threading.Thread.Sleep(100)

                            Loop

                            processCompleted = False

                        Catch ex As SqlException

                            ' A SqlException from starting the command or from the loop ends here:
                            ' the failure is reported, the main connection is closed and the Using
                            ' blocks dispose the rest.
                            BackupFailed("Backup operation encountered a SQL exception", ex)
                            sqlCon.Close()
                            Exit Sub

                        End Try

                    End Using

                End Using

            End Using

            ' Reached after the command completes or after a KILL. BackupFinished is raised before
            ' Running is cleared, so a handler still sees Running = True.
            RaiseEvent BackupFinished(Me, EventArgs.Empty)
            Me.Running = False

        End Sub

        ''' <summary>
        ''' Message payload: Error is True only for failures reported by BackupFailed. Warnings and
        ''' forwarded server messages use False and carry InnerException only when an exception
        ''' caused them.
        ''' </summary>
        Class BackupMessageEventArgs

            Inherits EventArgs

            Dim m_Error As Boolean
            Dim m_InnerException As Exception
            Dim m_Message As String

            ''' <summary>
            ''' [error] is bracketed because Error is a Visual Basic keyword.
            ''' </summary>
            Sub New(Message As String, [error] As Boolean, InnerException As Exception)

                m_Message = Message
                m_Error = [error]
                m_InnerException = InnerException

            End Sub

            Sub New(Message As String)

                m_Message = Message
                m_Error = False
                m_InnerException = Nothing

            End Sub

            Public ReadOnly Property [Error] As Boolean
                Get
                    Return m_Error
                End Get
            End Property

            Public ReadOnly Property InnerException As Exception
                Get
                    Return m_InnerException
                End Get
            End Property

            Public ReadOnly Property Message As String
                Get
                    Return m_Message
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Progress payload carrying percent_complete as read from the server.
        ''' </summary>
        Class BackupProgressEventArgs

            Inherits EventArgs

            Dim m_Percentage As Single

            Sub New(Percentage As Single)

                m_Percentage = Percentage

            End Sub

            Public ReadOnly Property Percentage As Single
                Get
                    Return m_Percentage
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Restores one database from a disk file using the same worker-thread, stop-flag and event
    ''' pattern as MsSqlDbBackup. An instance also runs at most one restore, since its thread is
    ''' created once.
    ''' </summary>
    Public Class MsSqlDbRestore

        ''' <summary>
        ''' Nothing makes the worker use the backup default name pattern with the current minute, so
        ''' set this to restore from any other file.
        ''' </summary>
        Dim m_RestoreFileName As String = Nothing
        Dim m_Compression As Boolean = True
        Dim m_ConnectionString As String
        Dim m_CopyOnly As Boolean = True
        Dim m_Database As String
        Dim m_KillProcess As Boolean = False
        ''' <summary>
        ''' Bound to ProcessSqlRestore when the instance is created; BeginRestore only starts it.
        ''' </summary>
        Dim m_ThreadProcess As New Threading.Thread(AddressOf ProcessSqlRestore)
        Dim m_Running As Boolean

        Public Event RestoreFinished As EventHandler
        Public Event RestoreMessage As EventHandler(Of RestoreMessageEventArgs)
        Public Event RestoreProgress As EventHandler(Of RestoreProgressEventArgs)

        ''' <summary>
        ''' As in MsSqlDbBackup, the database argument is assigned after the string's Initial
        ''' Catalog is copied, so it overrides it.
        ''' </summary>
        Public Sub New(ByVal connectionString As String, ByVal database As String)

            Me.ConnectionString = connectionString
            m_Database = database

        End Sub

        Public Sub New(ByVal connectionString As String)

            Me.ConnectionString = connectionString

        End Sub

        Public Property RestoreFileName As String
            Get
                Return m_RestoreFileName
            End Get
            Set(value As String)

                If Running = False Then m_RestoreFileName = value

            End Set
        End Property

        Public Property Compression As Boolean
            Get
                Return m_Compression
            End Get
            Set(value As Boolean)

                If Running = False Then m_Compression = value

            End Set
        End Property

        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)

                If Running = False Then

                    Try

                        Dim builder As New SqlConnectionStringBuilder(value)
                        m_Database = builder.InitialCatalog
                        m_ConnectionString = builder.ConnectionString

                    Catch

                    End Try

                End If

            End Set
        End Property

        Public Property CopyOnly As Boolean
            Get
                Return m_CopyOnly
            End Get
            Set(value As Boolean)

                If Running = False Then m_CopyOnly = value

            End Set
        End Property

        Public Property Database As String
            Get
                Return m_Database
            End Get
            Set(value As String)

                If Running = False Then m_Database = value

            End Set
        End Property

        Public Property Running As Boolean
            Get
                Return m_Running
            End Get
            Private Set(Value As Boolean)

                m_Running = Value

            End Set
        End Property

        ''' <summary>
        ''' Same checks and start order as BeginBackup; a second call on the same instance throws
        ''' from Thread.Start.
        ''' </summary>
        Public Sub BeginRestore()

            If m_Database = "" OrElse m_ConnectionString = "" Then Throw New Exception("Connection is not initialized.")

            Me.Running = True
            m_KillProcess = False
            m_ThreadProcess.Start()

        End Sub

        ''' <summary>
        ''' Waits on the calling thread, checking Running every 500 ms; returns at once if no
        ''' restore is running.
        ''' </summary>
        Public Sub BlockUntilFinished()

            If Me.Running = False Then Exit Sub

            Do While Me.Running
                System.Threading.Thread.Sleep(500)
            Loop

        End Sub

        ''' <summary>
        ''' Despite its name, this is the stop request for the restore worker; it only sets the flag
        ''' that ProcessSqlRestore polls.
        ''' </summary>
        Public Sub EndBackup()
            m_KillProcess = True
        End Sub

        ''' <summary>
        ''' Clears Running before raising RestoreMessage with Error = True and then RestoreFinished.
        ''' </summary>
        Private Sub RestoreFailed(ByVal message As String, ByVal e As Exception)

            Me.Running = False
            RaiseEvent RestoreMessage(Me, New RestoreMessageEventArgs(message, True, e))
            RaiseEvent RestoreFinished(Me, EventArgs.Empty)

        End Sub


        ''' <summary>
        ''' Same sequence as ProcessSqlBackup, with RESTORE in place of BACKUP and the Restore
        ''' events throughout.
        ''' </summary>
        Private Sub ProcessSqlRestore()

            Me.Running = True

            'Check if there's a thread name

            If Threading.Thread.CurrentThread.Name = "" Then Threading.Thread.CurrentThread.Name = "SQL Restore"

            Using sqlCon As New SqlConnection

                'We need to open the connection to execute the restore command

                Dim canCommit As Boolean = True
                ' Works on a copy, so asynchronous processing and the default application name do
                ' not change ConnectionString.
                Dim builder As New SqlConnectionStringBuilder(m_ConnectionString)
                builder.AsynchronousProcessing = True
                If builder.ApplicationName = "" Then builder.ApplicationName = "SQL Restore"
                sqlCon.ConnectionString = builder.ConnectionString
                AddHandler sqlCon.InfoMessage, Sub(sender As Object, e As SqlInfoMessageEventArgs) RaiseEvent RestoreMessage(Me, New RestoreMessageEventArgs(e.Message))

                Try

                    sqlCon.Open()

                Catch ex As SqlException

                    RestoreFailed("SqlConnection could not open.", ex)

                    Exit Sub

                End Try

                If sqlCon.State <> ConnectionState.Open Then

                    RestoreFailed("SqlConnection could not open.", Nothing)

                    Exit Sub

                End If

                Dim options As New List(Of String)
                Dim spId As Short = 0

                Using command As New SqlCommand

                    command.Connection = sqlCon
                    command.CommandText = "SELECT @@SPID"

                    Try

                        ' Session id used for progress polling and KILL; stays 0 if it cannot be
                        ' read.
                        spId = CShort(command.ExecuteScalar)

                    Catch ex As SqlException

                    Catch ex As InvalidOperationException

                    End Try

                    Dim serverVersion = sqlCon.ServerVersion.Split(".")(0)
                    Dim version As Integer

                    If Integer.TryParse(serverVersion, version) Then

                        If m_CopyOnly AndAlso version >= 10 Then options.Add("COPY_ONLY")

                        If m_Compression AndAlso version >= 10 Then

                            'Check if we're the Enterprise edition
                            command.CommandText = "SELECT SERVERPROPERTY('EngineEdition')"
                            Dim edition As Integer = 0

                            Try

                                edition = CType(command.ExecuteScalar, Integer)

                                If (Compression = True) AndAlso (edition = 2 OrElse edition = 3) Then options.Add("COMPRESSION")

                            Catch ex As SqlException

                                RaiseEvent RestoreMessage(Me, New RestoreMessageEventArgs("Unable to check for Engine Edition."))

                            End Try

                        End If

                    End If

                    Dim optionString As String
                    If options.Count > 0 Then
                        optionString = " WITH " + String.Join(", ", options.ToArray)
                    Else
                        optionString = ""
                    End If

                    Dim filename As String

                    If m_RestoreFileName Is Nothing Then
                        filename = String.Format("{0}_{1}.bak", m_Database, DateTime.Now.ToString("yyyyMMddHHmm"))
                    Else
                        filename = m_RestoreFileName
                    End If

                    ' Switches this session to master first, because a restore needs the target
                    ' database free of sessions, which would include this one if Initial Catalog
                    ' named it.
                    command.CommandText = String.Format("USE MASTER RESTORE DATABASE @database FROM DISK = @filename {0}", optionString)
                    command.Parameters.Clear()
                    command.Parameters.AddWithValue("@database", m_Database)
                    command.Parameters.AddWithValue("@filename", filename)

                    Dim processCompleted As Boolean = True

                    ' The status connection uses the same settings; its database context is not
                    ' affected by the USE above.
                    Using sqlConStatus As New SqlConnection(sqlCon.ConnectionString)

                        Dim canConnect As Boolean = True

                        If spId = 0 Then

                            canConnect = False

                        Else

                            Try

                                sqlConStatus.Open()

                            Catch ex As SqlException

                                canConnect = False
                                RaiseEvent RestoreMessage(Me, New RestoreMessageEventArgs("Unable to monitor restore status, second connection failed. Will attempt to continue with restore without progress bar.", False, ex))

                            End Try

                        End If

                        Dim asyncComplete As IAsyncResult

                        Try

                            ' Runs the restore asynchronously so the loop can report progress and
                            ' watch the stop flag.
                            asyncComplete = command.BeginExecuteNonQuery()

                            Do Until asyncComplete.IsCompleted

                                Using statusCommand As New SqlCommand("SELECT percent_complete FROM sys.dm_exec_requests WHERE session_id = @SID", sqlConStatus)

                                    statusCommand.Parameters.AddWithValue("@SID", spId)

                                    ' With a status connection, a stop sends KILL for the
                                    ' restoring session and leaves the loop; without one, the
                                    ' worker only stops waiting.
                                    If m_KillProcess AndAlso canConnect Then

                                        RaiseEvent RestoreMessage(Me, New RestoreMessageEventArgs("Restore process is exiting due to user request."))
                                        statusCommand.CommandText = "KILL @SID"
                                        statusCommand.BeginExecuteNonQuery()
                                        Exit Do

                                    ElseIf m_KillProcess Then

                                        RaiseEvent RestoreMessage(Me, New RestoreMessageEventArgs("Restore process is exiting due to user request."))
                                        RaiseEvent RestoreFinished(Me, EventArgs.Empty)
                                        Me.Running = False
                                        Exit Sub

                                    Else

                                        If canConnect Then

                                            Try

                                                ' Failed progress reads are swallowed, so that pass
                                                ' raises no RestoreProgress.
                                                Dim result As Single = statusCommand.ExecuteScalar
                                                RaiseEvent RestoreProgress(Me, New RestoreProgressEventArgs(result))

                                            Catch ex As Exception

                                                'Squelch exceptions
                                            End Try

                                        End If

                                    End If

                                End Using

                                System.Threading.Thread.Sleep(100)

                            Loop

                            processCompleted = False

                        Catch ex As SqlException

                            ' Reports the failure with Error = True, closes the main connection
                            ' and returns; RestoreFinished comes from RestoreFailed.
                            RestoreFailed("Restore operation encountered a SQL exception", ex)
                            sqlCon.Close()
                            Exit Sub

                        End Try

                    End Using

                End Using

            End Using

            ' Normal end or end after KILL: RestoreFinished fires while Running is still True.
            RaiseEvent RestoreFinished(Me, EventArgs.Empty)
            Me.Running = False

        End Sub

        ''' <summary>
        ''' Same shape as BackupMessageEventArgs: Error is True only for failures from
        ''' RestoreFailed.
        ''' </summary>
        Class RestoreMessageEventArgs

            Inherits EventArgs

            Dim m_Error As Boolean
            Dim m_InnerException As Exception
            Dim m_Message As String

            Sub New(Message As String, [error] As Boolean, InnerException As Exception)

                m_Message = Message
                m_Error = [error]
                m_InnerException = InnerException

            End Sub

            Sub New(Message As String)

                m_Message = Message
                m_Error = False
                m_InnerException = Nothing

            End Sub

            Public ReadOnly Property [Error] As Boolean
                Get
                    Return m_Error
                End Get
            End Property

            Public ReadOnly Property InnerException As Exception
                Get
                    Return m_InnerException
                End Get
            End Property

            Public ReadOnly Property Message As String
                Get
                    Return m_Message
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Carries the restore's percent_complete value read from sys.dm_exec_requests.
        ''' </summary>
        Class RestoreProgressEventArgs

            Inherits EventArgs

            Dim m_Percentage As Single

            Sub New(Percentage As Single)

                m_Percentage = Percentage

            End Sub

            Public ReadOnly Property Percentage As Single
                Get
                    Return m_Percentage
                End Get
            End Property

        End Class

    End Class

End Class
End Namespace
