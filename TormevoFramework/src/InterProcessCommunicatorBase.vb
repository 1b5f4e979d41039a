Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Public Class InterProcessCommunicatorBase
    Private Enum CommandVerbs As Integer
        Exec
        Help
        [Exit]
    End Enum
    Private mFileName As String
    Private mArgs As String
    Private mProcess As Process
    Private Property Process As Process
        Get
            ' The child process is disposed and cleared as soon as it has exited, so callers get
            ' Nothing and Send and Receive quietly do nothing from then on.
            If (mProcess IsNot Nothing) AndAlso (mProcess.HasExited) Then
                Try
                    mProcess.Dispose()
                Catch ex As Exception
                End Try
                mProcess = Nothing
            End If
            Return mProcess
        End Get
        Set(value As Process)
            mProcess = Value
        End Set
    End Property
    ''' <summary>
    ''' Turns a Base64 payload from the child back into an object array by running BinaryFormatter
    ''' over the decoded bytes; the payload is expected to be an Object() written the same way
    ''' BinarySerialize writes one.
    ''' </summary>
    Private Function BinaryDeserialize(ByVal values As String) As Object()
        Dim objResult As Object() = Nothing
        Dim objBinaryFormatter As BinaryFormatter = Nothing
        Try
            objBinaryFormatter = New BinaryFormatter
            Using objMemoryStream As New MemoryStream(System.Convert.FromBase64String(values))
                objResult = objBinaryFormatter.Deserialize(objMemoryStream)
            End Using
        Finally
            objBinaryFormatter = Nothing
        End Try
        Return objResult
    End Function
    ''' <summary>
    ''' Packs the arguments of a call into one Base64 string, which contains no spaces or line
    ''' breaks and so travels as a single token at the end of an Exec line.
    ''' </summary>
    Private Function BinarySerialize(ByVal ParamArray values As Object()) As String
        Dim objBinaryFormatter As BinaryFormatter = Nothing
        Dim objValues As Object() = Nothing
        Try
            ReDim objValues(0 To (values.Length - 1))
            For intIndex As Integer = 0 To (values.Length - 1) Step 1
                If values(intIndex) IsNot Nothing Then
                    ' IntPtr values are sent as plain numbers sized to the current pointer width,
                    ' so a handle in a 64-bit process becomes a Long and one in a 32-bit process
                    ' becomes an Integer; Nothing entries stay Nothing.
                    If TypeOf (values(intIndex)) Is System.IntPtr Then
                        If IntPtr.Size = 4 Then
                            objValues(intIndex) = CInt(values(intIndex))
                        ElseIf IntPtr.Size = 8 Then
                            objValues(intIndex) = CLng(values(intIndex))
                        End If
                    Else
                        objValues(intIndex) = values(intIndex)
                    End If
                End If
            Next
            objBinaryFormatter = New BinaryFormatter
            Using objMemoryStream As New MemoryStream
                objBinaryFormatter.Serialize(objMemoryStream, objValues)
                objMemoryStream.Position = 0
                Return System.Convert.ToBase64String(objMemoryStream.ToArray())
            End Using
        Finally
            objBinaryFormatter = Nothing
        End Try
    End Function
    Private mCommands As System.Collections.Generic.List(Of String)
    Public ReadOnly Property Commands As System.Collections.Generic.List(Of String)
        Get
            ' The command list is asked of the child once with a bare Help and cached; ExitProcess
            ' clears the cache.
            If mCommands Is Nothing Then mCommands = GetList()
            Return mCommands
        End Get
    End Property
    Private mFunctions As System.Collections.Generic.List(Of String)
    Public ReadOnly Property Functions As System.Collections.Generic.List(Of String)
        Get
            ' Functions are listed by sending "Help Exec", using the enum member name as the verb.
            If mFunctions Is Nothing Then mFunctions = GetList(System.Enum.GetName(GetType(CommandVerbs), CommandVerbs.Exec))
            Return mFunctions
        End Get
    End Property
    Private Function GetList(Optional ByVal SubVerb As String = Nothing) As System.Collections.Generic.List(Of String)
        ' Holding the lock keeps the Help request and its reply line paired even if other threads
        ' call CallFunction or ExitProcess at the same moment.
        SyncLock Me
            'Query the child process commands.
            If (SubVerb Is Nothing) OrElse (SubVerb.Trim(" ", Chr(9)).Length = 0) Then
                Send(System.Enum.GetName(GetType(CommandVerbs), CommandVerbs.Help))
            Else
                Send(System.Enum.GetName(GetType(CommandVerbs), CommandVerbs.Help) & " " & SubVerb.Trim(" ", Chr(9)))
            End If
            'Listen for a response.
            Dim strMessage As String = Receive(True)
            'Parse the response if it's valid.
            If (strMessage IsNot Nothing) AndAlso (strMessage.Length > 0) Then
                Dim objList As New System.Collections.Generic.List(Of String)
                ' The reply is split on spaces and tabs, so two separators in a row leave an empty
                ' entry in the list; with no child process Receive returns "ACK", and the list
                ' holds that single word.
                For Each item As String In strMessage.Split(" ", Chr(9))
                    objList.Add(item)
                Next
                Return objList
            End If
            'Invalid response (which may be desired)
            Return New System.Collections.Generic.List(Of String)
        End SyncLock
    End Function
    ''' <summary>
    ''' A NotSupportedException, raised by Receive for a reply that starts with neither ACK nor
    ''' NACK, is reported as unsupported; any other failure is thrown again.
    ''' </summary>
    Public Function IsCommandSupported(ByVal token As String) As Boolean
        Try
            Return IsTokenInList(Commands, token)
        Catch ex2 As NotSupportedException
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function IsFunctionSupported(ByVal token As String) As Boolean
        Try
            Return IsTokenInList(Functions, token)
        Catch ex2 As NotSupportedException
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function IsTokenInList(ByVal list As System.Collections.Generic.List(Of String), ByVal token As String) As Boolean
        'Queries the helper's supporting commands.
        If list IsNot Nothing Then
            ' Concatenating with "" turns a Nothing token into an empty string, and the match
            ' ignores case and surrounding blanks, so " EXEC " matches an entry "exec".
            token = ("" & token).Trim(" ", Chr(9)).ToLower()
            'Is the desired command in the supported list?
            For Each item As String In list
                If item.Trim(" ", Chr(9)).ToLower() = token Then Return True
            Next
        End If
        Return False
    End Function
    Public Function Receive(Optional ByVal bCheckForException As Boolean = False) As String
        If Process IsNot Nothing Then
            ' Reads exactly one line from the child; at end of stream ReadLine gives Nothing,
            ' which the concatenation turns into an empty string that is returned as is.
            Dim strResponse As String = "" & Process.StandardOutput.ReadLine()
            strResponse = strResponse.Trim(" ", Chr(9))
            If strResponse.Length > 0 Then
                ' The ACK test comes first and does not catch NACK replies, since "NACK" does not
                ' begin with "ACK"; in both cases the prefix is cut off and the rest, trimmed, is
                ' the payload.
                If strResponse.ToUpper().StartsWith("ACK") Then
                    Return strResponse.Substring(3).Trim(" ", Chr(9))
                ElseIf strResponse.ToUpper().StartsWith("NACK") Then
                    ' Without the check a NACK payload is returned like an ACK payload, so the
                    ' caller must deserialize it and look for exceptions itself, as CallFunction
                    ' and ExitProcess do.
                    If bCheckForException Then
                        Dim objData = BinaryDeserialize(strResponse.Substring(4).Trim(" ", Chr(9)))
                        If objData IsNot Nothing Then
                            For Each item In objData
                                If TypeOf (item) Is Exception Then Throw DirectCast(item, Exception)
                            Next
                        End If
                    End If
                    Return strResponse.Substring(4).Trim(" ", Chr(9))
                Else
                    Throw New NotSupportedException("Response string is not valid.")
                End If
            Else
                Return strResponse
            End If
        End If
        ' With no running child, "ACK" is returned so callers see a reply.
        Return "ACK"
    End Function
    Public Sub Send(ByVal Message As String)
        If Process IsNot Nothing Then
            Message = ("" & Message)
            ' Line breaks are removed because the child reads one command per line; an embedded
            ' break would split one message into two commands.
            If Message.Contains(vbCrLf) Then Message = Message.Replace(vbCrLf, String.Empty)
            If Message.Contains(vbCr) Then Message = Message.Replace(vbCr, String.Empty)
            If Message.Contains(vbLf) Then Message = Message.Replace(vbLf, String.Empty)
            Process.StandardInput.WriteLine(Message)
        End If
    End Sub
    ''' <summary>
    ''' The child is started right away, so the instance talks to a live process from construction
    ''' on; its commands are only asked for when Commands or Functions is first read.
    ''' </summary>
    Public Sub New(ByVal Path As String, ByVal Args As String)
        mFileName = Path
        mArgs = Args
        Dim objProcessStartInfo As New ProcessStartInfo
        With objProcessStartInfo
            'Configure the startup.
            .FileName = mFileName
            .Arguments = mArgs
            'Prepare as a hidden window process but redirect all input output through us.
            .CreateNoWindow = True
            .LoadUserProfile = True
            'Capture the input of the console process.
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
            'Hide the window.
            .WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            ' The child runs in the folder holding its executable, so relative paths it uses
            ' resolve there.
            .WorkingDirectory = System.IO.Path.GetDirectoryName(mFileName)
            ' Shell execution must be off for the standard streams to be redirected; standard
            ' error is not redirected.
            .UseShellExecute = False
        End With
        'Now let's launch our console.
        mProcess = Process.Start(objProcessStartInfo)
    End Sub
    ''' <summary>
    ''' The lock spans the support checks, the request and the reply, and the lock is re-entrant on
    ''' the same thread, so the nested GetList calls made by the checks do not block.
    ''' </summary>
    Protected Overridable Function CallFunction(ByVal FunctionName As String, ByVal ParamArray Args As Object()) As Object()
        SyncLock Me
            Dim strExecToken As String = System.Enum.GetName(GetType(CommandVerbs), CommandVerbs.Exec)
            'query for support, formatting "EXEC" to the specific format.
            FunctionName = String.Empty & FunctionName
            FunctionName = FunctionName.Trim(" ", Chr(9))
            ' Both checks may cause Help round trips to the child the first time they run;
            ' afterwards they use the cached lists.
            If Not (IsCommandSupported(strExecToken)) Then Throw New NotSupportedException(strExecToken & " command is not supported by the communications interface.")
            If Not (IsFunctionSupported(FunctionName)) Then Throw New NotSupportedException(FunctionName & " function is not supported by the communications interface.")
            'Transmit function request header.
            If (Args Is Nothing) OrElse (Args.Length = 0) Then
                Send(strExecToken & " " & FunctionName)
            Else
                ' The request line is the verb, the function name and, when there are arguments,
                ' one Base64 token, e.g. "Exec Add <base64>".
                Send(strExecToken & " " & FunctionName & " " & BinarySerialize(Args))
            End If
            'Read the response from the standard output of the child process.
            Dim strMessage As String = Receive()
            If (strMessage IsNot Nothing) AndAlso (strMessage.Length > 0) Then
                ' Receive is called without the exception check, so ACK and NACK payloads both
                ' arrive here and are handled the same way.
                Dim objData = BinaryDeserialize(strMessage)
                'Special handling of NACK that may return exceptions.
                For Each item In objData
                    ' The first Exception found in the returned array is thrown in the caller, so
                    ' errors in the child surface as ordinary exceptions.
                    If TypeOf (item) Is Exception Then Throw DirectCast(item, Exception)
                Next
                Return objData
            End If
            Return Nothing
        End SyncLock
    End Function
    Public Overridable Function ExitProcess() As Boolean
        SyncLock Me
            Try
                Dim objChildProcess As System.Diagnostics.Process = Process
                'Exit the supervised child process.
                If objChildProcess IsNot Nothing Then
                    Dim strCommand As String = System.Enum.GetName(GetType(CommandVerbs), CommandVerbs.Exit)
                    'query for support, formatting "EXIT" to the specific format.
                    'Gracefully tell the child to exit command processing.
                    If IsCommandSupported(strCommand) Then
                        Try
                            Send(strCommand)
                        Catch ex As Exception
                            ' If sending Exit fails, False is returned, but the Finally block
                            ' still disposes the process and clears the cached lists.
                            Return False
                        End Try
                        'Read the response from the standard output of the child process.
                        Dim strMessage As String = Receive()
                        If (strMessage IsNot Nothing) AndAlso (strMessage.Length > 0) Then
                            Dim objData = BinaryDeserialize(strMessage)
                            'Special handling of NACK that may return exceptions.
                            For Each item In objData
                                ' An exception returned in answer to Exit propagates to the caller
                                ' after the Finally block has cleaned up.
                                If TypeOf (item) Is Exception Then Throw DirectCast(item, Exception)
                            Next
                        End If
                    End If
                    'Close the child process.
                    Try
                        ' Each closing step swallows its own error so that a failure in one does
                        ' not skip the steps after it.
                        objChildProcess.CloseMainWindow()
                    Catch
                    End Try
                    Try
                        objChildProcess.Close()
                    Catch
                    End Try
                    Try
                        objChildProcess.Dispose()
                    Catch
                    End Try
                End If
            Finally
                If mProcess IsNot Nothing Then
                    Try
                        mProcess.Dispose()
                    Catch
                    End Try
                End If
                Process = Nothing
                ' The cached lists are cleared so they are asked for again instead of keeping the
                ' old child's answers.
                mCommands = Nothing
                mFunctions = Nothing
            End Try
            Return True
        End SyncLock
    End Function
End Class
