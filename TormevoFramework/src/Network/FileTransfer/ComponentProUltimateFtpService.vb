' Runs one SFTP operation against a remote server through a lazily created ComponentPro Sftp
' instance, using the settings held by a ComponentProUltimateFtpClient. Process connects with the
' ConnectClient host and port and authenticates with the PasswordAuthenticateClient credentials.
' It then calls Transport, which picks the operation from TransportClient.TransportCommand and
' wraps the outcome in an ITransportResult. The connection is closed in a Finally block whether or
' not the operation throws. The three client properties read and write through the wrapped client
' object, so a constructor must set it first; Dispose disconnects and then disposes both the Sftp
' instance and the wrapped client.
Imports System
Imports System.Net
Imports System.Net.Security
Imports System.Reflection
Imports ComponentPro
Imports ComponentPro.Net
Imports ComponentPro.IO
Imports System.Diagnostics
Imports Tormevo.Framework.Utils


Namespace Network.FileTransfer
Public Class ComponentProUltimateFtpService
    Implements IExceptionHandler, IDisposable

#Region "Class Properties"

    ''' <summary>
    ''' Backing field for Provider; it stays Nothing until Provider is first read, and Dispose calls
    ''' Dispose on it directly.
    ''' </summary>
    Protected _SftpProvider As Sftp
    Public ReadOnly Property Provider() As Sftp
        Get
            ' Created on first access, so every member that goes through Provider, including
            ' Disconnect, shares one Sftp instance for the life of this object.
            If _SftpProvider Is Nothing Then
                _SftpProvider = New Sftp()
            End If
            Return _SftpProvider
        End Get
    End Property

    ''' <summary>
    ''' Holds the connection, credential and transport settings; the three properties below are
    ''' views onto it rather than separate storage.
    ''' </summary>
    Public Property ComponentProUltimateFtpClient As ComponentProUltimateFtpClient
    Public Property ConnectClient As ConnectClient
        Get
            Return Me.ComponentProUltimateFtpClient.ConnectClient
        End Get
        Set(value As ConnectClient)
            Me.ComponentProUltimateFtpClient.ConnectClient = value
        End Set
    End Property

    Public Property PasswordAuthenticateClient As PasswordAuthenticateClient
        Get
            Return Me.ComponentProUltimateFtpClient.PasswordAuthenticateClient
        End Get
        Set(value As PasswordAuthenticateClient)
            Me.ComponentProUltimateFtpClient.PasswordAuthenticateClient = value
        End Set
    End Property

    Public Property TransportClient As TransportClient
        Get
            Return Me.ComponentProUltimateFtpClient.TransportClient
        End Get
        Set(value As TransportClient)
            Me.ComponentProUltimateFtpClient.TransportClient = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New(Optional connectClient As ConnectClient = Nothing, Optional passwordAuthenticateClient As PasswordAuthenticateClient = Nothing, Optional transportClient As TransportClient = Nothing)
        ' The wrapped client is built from the individual settings, and the three setting objects
        ' are then attached to it. As a result the ConnectClient, PasswordAuthenticateClient and
        ' TransportClient properties return the same instances that were passed in. The last two
        ' constructor arguments are passed as empty strings.
        Me.ComponentProUltimateFtpClient = New ComponentProUltimateFtpClient(connectClient.Host,
                                                                 connectClient.Port,
                                                                 transportClient.RemoteUri.AbsolutePath,
                                                                 transportClient.LocalDirectory,
                                                                 passwordAuthenticateClient.Username,
                                                                 passwordAuthenticateClient.Password,
                                                                 transportClient.TransportCommand,
                                                                 transportClient.FtpProtocol,
                                                                 transportClient.FilenamePattern,
                                                                 "",
                                                                 "")
        Me.ComponentProUltimateFtpClient.ConnectClient = connectClient
        Me.ComponentProUltimateFtpClient.PasswordAuthenticateClient = passwordAuthenticateClient
        Me.ComponentProUltimateFtpClient.TransportClient = transportClient
    End Sub
    ''' <summary>
    ''' Uses the given client as is; its ConnectClient, PasswordAuthenticateClient and
    ''' TransportClient must already be set for Process to work.
    ''' </summary>
    Public Sub New(client As ComponentProUltimateFtpClient)
        Me.ComponentProUltimateFtpClient = client
    End Sub

#End Region

#Region "Methods"


    ''' <summary>
    ''' Returns the result of Transport; if connecting, authenticating or the operation throws, the
    ''' exception propagates after the Finally block has disconnected, and no result is returned.
    ''' </summary>
    Public Function Process() As ITransportResult
        Dim transportResult As ITransportResult = Nothing

        Try
            'Connect
            Provider.Connect(Me.ConnectClient.Host, Me.ConnectClient.Port)

            'Authenticate
            Provider.Authenticate(Me.PasswordAuthenticateClient.Username, Me.PasswordAuthenticateClient.Password)


            'Transport (Upload, Download, DeleteRemoteFile, ListingRemoteFileNames, test...)
            transportResult = Transport()


        Finally
            'Disconnect 
            If Provider.IsConnected Then Provider.Disconnect()
        End Try


        Return transportResult
    End Function


    Public Function Transport() As ITransportResult


        Dim result As ITransportResult

        ' Sets the certificate validation callback on ServicePointManager, which is global to the
        ' application domain and stays in place after this call returns.
        ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf TormevoX509Validator.CertificateValidationCallBack)

        Select Case Me.TransportClient.TransportCommand
            Case TransportClient.TransportCommandOptions.TestConnection
                ' Round-trip check: an empty local file is uploaded, deleted locally, downloaded
                ' back, then removed on both sides. Success is reported only if none of these
                ' steps throws.
                Dim testLocalFileName = "test.txt"
                Dim localTestFilePath As String = String.Format("C:\\FTP\\From\\{0}", testLocalFileName)
                ' The file name is appended directly to the remote path, so the path needs a
                ' trailing separator: an AbsolutePath of /inbox/ gives /inbox/test.txt, while
                ' /inbox gives /inboxtest.txt.
                Dim remoteTestFilePath As String = String.Format("{0}{1}", Me.TransportClient.RemoteUri.AbsolutePath, testLocalFileName)

                Me.CreateLocalFile(localTestFilePath)

                Provider.UploadFile(localTestFilePath, remoteTestFilePath)

                ' Deleting the local copy before downloading means the download has to recreate
                ' the file from the server copy.
                Me.DeleteLocalFile(localTestFilePath)

                Provider.DownloadFile(remoteTestFilePath, localTestFilePath)

                Provider.DeleteFile(remoteTestFilePath)

                Me.DeleteLocalFile(localTestFilePath)

                result = New EmptyTransportResult(True, "", "")

            Case TransportClient.TransportCommandOptions.SingleFileUpload
                ' For uploads, LocalDirectory is the source file path and the RemoteUri path is
                ' the destination file; the download case below swaps the two.
                Provider.UploadFile(Me.TransportClient.LocalDirectory, Me.TransportClient.RemoteUri.AbsolutePath)
                result = New SingleFileTransportResult(True, Me.TransportClient.RemoteUri.AbsolutePath)

            Case TransportClient.TransportCommandOptions.SingleFileDownload
                Provider.DownloadFile(Me.TransportClient.RemoteUri.AbsolutePath, Me.TransportClient.LocalDirectory)
                result = New SingleFileTransportResult(True, Me.TransportClient.LocalDirectory)

            Case TransportClient.TransportCommandOptions.FileExists
                ' The result's success flag carries whether the remote file exists, so False here
                ' is an answer rather than a failure.
                result = New SingleFileTransportResult(Provider.FileExists(Me.TransportClient.RemoteUri.AbsolutePath), Me.TransportClient.RemoteUri.AbsolutePath)

            Case TransportClient.TransportCommandOptions.DeleteRemoteFile
                Provider.DeleteFile(Me.TransportClient.RemoteUri.AbsolutePath)
                result = New SingleFileTransportResult(True, Me.TransportClient.RemoteUri.AbsolutePath)

            Case TransportClient.TransportCommandOptions.RetrieveAllRemoteFileNames
                Dim IsNewFileAvailable = True

                ' Lists RemoteDirectory rather than the RemoteUri path and keeps only entry names,
                ' and the availability flag above is passed as True whatever the listing holds.
                Dim fileInfoCol As ComponentPro.IO.FileInfoCollection = Provider.ListDirectory(Me.TransportClient.RemoteDirectory)
                Dim fileList As List(Of String) = fileInfoCol.Select(Function(f) f.Name).ToList()
                result = New FilenameRetrievalTransportResult(IsNewFileAvailable, fileList)
            Case Else
                ' Commands without a case return a failed result carrying the command name instead
                ' of throwing.
                result = New UnexpectedTransportResult(False,
                                    "Unhandled TransportCommand",
                                    String.Format("The TransportClient.TransportCommand, '{0}', was not handled.",
                                                  Me.TransportClient.TransportCommand.ToString()))
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Returns True when Disconnect completes without an exception. When it throws and
    ''' throwExceptionIfFails is False, the exception is swallowed and the return value reports
    ''' whether the session is still connected.
    ''' </summary>
    Private Function DisconnectServer(Optional throwExceptionIfFails As Boolean = False) As Boolean
        Try
            If Provider.IsConnected Then Provider.Disconnect()
            Return True
        Catch exDiscon As Exception
            If throwExceptionIfFails Then
                Throw exDiscon
            End If
        End Try
        Return Not Provider.IsConnected
    End Function
    ''' <summary>
    ''' Calls DisconnectServer once per attempt, counting down to 1. Only the final attempt passes
    ''' throwExceptionIfFails, so earlier failures are ignored and a failure on the last one is
    ''' rethrown through HandleException. For example, with 3 attempts, attempts 3 and 2 swallow
    ''' errors and attempt 1 rethrows. The loop does not stop early on success, but later passes
    ''' skip Disconnect once IsConnected is False.
    ''' </summary>
    Public Function Disconnect(Optional numberOfAttemptsToTry As Integer = 1) As Boolean
        ' HandleException with no exception throws a new one, so a count below 1 ends the call
        ' here.
        If numberOfAttemptsToTry < 1 Then HandleException(Nothing, $"The 'Disconnect' parameter, 'numberOfAttemptsToTry', is assigned a value of '{numberOfAttemptsToTry}', cannot be less than 1.")
        For attempt As Integer = numberOfAttemptsToTry To 1 Step -1
            Try
                DisconnectServer(throwExceptionIfFails:=attempt < 2)
            Catch ex As Exception
                HandleException(ex, $"Could not disconnect from server after {numberOfAttemptsToTry} tries.")
            End Try
        Next
        Return Not Provider.IsConnected
    End Function

    ''' <summary>
    ''' Returns True without touching an existing file. Otherwise it creates an empty file, closes
    ''' the stream at once so the handle is released before the file is uploaded, and confirms that
    ''' the file exists.
    ''' </summary>
    Protected Function CreateLocalFile(filePath As String) As Boolean
        If System.IO.File.Exists(filePath) Then
            Return True
        End If
        Using stream As System.IO.FileStream = System.IO.File.Create(filePath)
        End Using
        Return System.IO.File.Exists(filePath)
    End Function
    ''' <summary>
    ''' A missing file counts as already deleted and returns True; otherwise the result confirms the
    ''' file is gone.
    ''' </summary>
    Protected Function DeleteLocalFile(filePath As String) As Boolean
        If Not System.IO.File.Exists(filePath) Then
            Return True
        End If
        Dim fileInfo = New System.IO.FileInfo(filePath)
        fileInfo.Delete()
        Return Not System.IO.File.Exists(filePath)
    End Function


    ''' <summary>
    ''' Default exception handler
    ''' </summary>
    ''' <param name="ex">Optional. The current exception.</param>
    ''' <param name="message">Optional. Custom message to append to internally genereated exception message.</param>
    Protected Sub HandleException(Optional ex As Exception = Nothing, Optional message As String = Nothing) Implements IExceptionHandler.HandleException
        ' With no exception, this builds a new one whose message names the calling method, taken
        ' from the stack frame one level up, e.g. ComponentProUltimateFtpService.Disconnect
        ' exception: followed by the message. With an exception, it rethrows that exception.
        ' Either way this method never returns normally.
        If ex Is Nothing Then Throw New Exception($"ComponentProUltimateFtpService.{New StackTrace().GetFrame(1).GetMethod().Name} exception{If(message Is Nothing, "", $": {message}")}.")
        Throw ex
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Makes cleanup run only once; a later Dispose only sets the flag again.
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Disconnect goes through Provider, which creates the Sftp instance if none existed,
            ' so _SftpProvider is set below. If disconnecting throws, both objects are still
            ' disposed, the exception then propagates and disposedValue stays False.
            Try
                Me.Disconnect(1) 'Disconnect the client
            Finally
                Me._SftpProvider.Dispose()
                Me.ComponentProUltimateFtpClient.Dispose()
            End Try
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub

#End Region


#Region "IDisposable Support"
    ''' <summary>
    ''' False until Dispose(Boolean) has finished its cleanup without throwing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant dispose calls
#End Region

End Class
End Namespace
