' Builds the settings for one FTP job and the result objects that report how a job ended.
' ComponentProUltimateFtpClient takes either a bare host with a relative path or a ready Uri, plus
' credentials and transfer options. From these it creates three parts: a ConnectClient from the
' URI and port, a PasswordAuthenticateClient from the credentials, and a TransportClient that
' stores the command, protocol, local folder, remote location and file naming options. No transfer
' runs in the shown code; TransportClient only holds values. FtpModule converts its enums to and
' from byte and boolean forms, and the result classes pair a success flag with a message, details
' and, per kind, a filename, a list of names or transfer statistics.
Option Explicit On
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.IO
Imports Tormevo.Framework.Common
Imports ComponentPro.IO


Namespace Network.FileTransfer
    ''' <summary>
    ''' Owns the three part clients and disposes them together, so callers hold one object per job
    ''' instead of three.
    ''' </summary>
    Public Class ComponentProUltimateFtpClient : Implements IExceptionHandler, IDisposable
#Region "Constructors and Destructors"

        ''' <summary>
        ''' Joins host and relative path into a URI string, then does the same setup as the Uri
        ''' overload.
        ''' </summary>
        Public Sub New(ByVal host As String,
                       ByVal port As Integer,
                       ByVal remoteRelativePath As String,
                       ByVal localPath As String,
                       ByVal username As String,
                       ByVal password As String,
                       ByVal command As TransportClient.TransportCommandOptions,
                       ByVal protocol As TransportClient.TransportProtocol,
                       Optional ByVal filenamePattern As String = "", Optional ByVal newFilePrefix As String = "", Optional ByVal newFileSuffix As String = "")
            ' Any scheme the host already carries is stripped, doubled slashes are collapsed, and
            ' one ftp scheme is put back in front. Host "srv" with path "/in" joins to "srv//in",
            ' collapses to "srv/in", then gets the prefix. The Replace is a single pass, so three
            ' slashes in a row still leave two.
            Dim uriString As String = "ftp://" + String.Format("{0}/{1}", host, remoteRelativePath).Replace("ftp://", "").Replace("//", "/")
            ' The Uri constructor throws UriFormatException when the joined string does not parse,
            ' so a malformed host stops construction here.
            Dim remoteUri As New Uri(uriString)
            Initialize(remoteUri, port, remoteRelativePath, localPath, username, password, command, protocol, filenamePattern, newFilePrefix, newFileSuffix)
        End Sub

        Public Sub New(ByVal remoteUri As Uri,
                       ByVal port As Integer,
                       ByVal remoteRelativePath As String,
                       ByVal localPath As String,
                       ByVal username As String,
                       ByVal password As String,
                       ByVal command As TransportClient.TransportCommandOptions,
                       ByVal protocol As TransportClient.TransportProtocol,
                       Optional ByVal filenamePattern As String = "", Optional ByVal newFilePrefix As String = "", Optional ByVal newFileSuffix As String = "")
            Call Initialize(remoteUri, port, remoteRelativePath, localPath, username, password, command, protocol, filenamePattern, newFilePrefix, newFileSuffix)
        End Sub

        ''' <summary>
        ''' Both constructors end here. Each call assigns new instances to all three part
        ''' properties; remoteRelativePath is accepted but the transport part takes its remote
        ''' location from remoteUri.
        ''' </summary>
        Protected Sub Initialize(ByVal remoteUri As Uri,
                                 ByVal port As Integer,
                                 ByVal remoteRelativePath As String,
                                 ByVal localPath As String,
                                 ByVal username As String,
                                 ByVal password As String,
                                 ByVal command As TransportClient.TransportCommandOptions,
                                 ByVal protocol As TransportClient.TransportProtocol,
                                 ByVal filenamePattern As String, ByVal newFilePrefix As String, ByVal newFileSuffix As String)
            ' The port is passed as its own argument; the URI built by the host overload never
            ' carries one.
            Me.ConnectClient = New ConnectClient(remoteUri, port)
            Me.PasswordAuthenticateClient = New PasswordAuthenticateClient(username, password)
            ' Passing a Uri selects the TransportClient overload that derives RemoteDirectory from
            ' the URI path.
            Me.TransportClient = New TransportClient(command, protocol, localPath, remoteUri, filenamePattern, newFilePrefix, newFileSuffix)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The part properties are public and settable, so a caller can swap a part after
        ''' construction; Dispose acts on whatever each property holds at that time.
        ''' </summary>
        Public Property ConnectClient As ConnectClient
        Public Property PasswordAuthenticateClient As PasswordAuthenticateClient
        Public Property TransportClient As TransportClient

        Public Sub HandleException(Optional ex As Exception = Nothing, Optional message As String = Nothing) Implements IExceptionHandler.HandleException
            Throw New NotImplementedException
        End Sub
#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        ''' <summary>
        ''' The three parts are disposed in the order they were created, and only on the first call;
        ''' later calls skip them and only set the flag again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
                Me.ConnectClient.Dispose
                Me.PasswordAuthenticateClient.Dispose
                Me.TransportClient.Dispose
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Holds the settings for one transfer. The two constructors differ only in how the remote side
    ''' is given: a finished Uri, or a host and a relative directory that are joined here.
    ''' </summary>
    Public Class TransportClient : Implements IClient
#Region "Constructors and Destructors"

        ''' <summary>
        ''' With a Uri, RemoteDirectory is read from that Uri, so the two remote properties describe
        ''' the same location.
        ''' </summary>
        Public Sub New(Optional command As TransportCommandOptions = TransportCommandOptions.Undetermined, Optional protocol As TransportProtocol = TransportProtocol.None, Optional localAbsoluteLocation As String = "", Optional remoteUri As Uri = Nothing, Optional filenamePattern As String = "", Optional newFilePrefix As String = "", Optional newFileSuffix As String = "")
            Me.FtpProtocol = protocol
            Me.TransportCommand = command
            Me.LocalDirectory = localAbsoluteLocation
            Me.RemoteUri = remoteUri
            ' AbsolutePath is the escaped path part of the URI and starts with a slash; a URI
            ' ending in "/in/daily" gives "/in/daily".
            Me.RemoteDirectory = remoteUri.AbsolutePath
            Me.FilenamePattern = filenamePattern
            Me.NewFilePrefix = newFilePrefix
            Me.NewFileSuffix = newFileSuffix
        End Sub

        ''' <summary>
        ''' Unlike the Uri overload, this one keeps the directory exactly as passed, with no leading
        ''' slash added and no escaping.
        ''' </summary>
        Public Sub New(Optional command As TransportCommandOptions = TransportCommandOptions.Undetermined, Optional protocol As TransportProtocol = TransportProtocol.None, Optional localAbsoluteLocation As String = "", Optional remoteHost As String = "", Optional remoteRelativeDirectory As String = "", Optional filenamePattern As String = "", Optional newFilePrefix As String = "", Optional newFileSuffix As String = "")
            Me.FtpProtocol = protocol
            Me.TransportCommand = command
            Me.LocalDirectory = localAbsoluteLocation
            ' RemoteDirectory here is the raw relative text, so it can differ from
            ' RemoteUri.AbsolutePath, for example "in" against "/in".
            Me.RemoteDirectory = remoteRelativeDirectory
            Me.FilenamePattern = filenamePattern
            ' A host without a scheme is taken as ftp. With no host there is no remote URI, so
            ' RemoteUri stays Nothing.
            Me.RemoteUri = If(remoteHost = "", Nothing, New Uri(If(remoteHost.Contains("://"), "", "ftp://") & String.Format("{0}/{1}", remoteHost, remoteRelativeDirectory)))
            Me.NewFilePrefix = newFilePrefix
            Me.NewFileSuffix = newFileSuffix
        End Sub

#End Region

#Region "Properties"

        Public Property RemoteUri As Uri
        Public Property RemoteDirectory As String
        Public Property FilenamePattern As String
        Public Property NewFilePrefix As String
        Public Property NewFileSuffix As String
        Public Property LocalDirectory As String
        ''' <summary>
        ''' Neither constructor sets LocalFileInfo, so it stays Nothing until a caller assigns it.
        ''' </summary>
        Public Property LocalFileInfo As System.IO.FileInfo
        Public Property FtpProtocol As TransportProtocol
        Public Property TransportCommand As TransportCommandOptions

        ''' <summary>
        ''' The names and numbers match FtpSecurityOptions one for one, so converting either enum to
        ''' Integer and back maps each name to the same name.
        ''' </summary>
        Enum TransportProtocol
            None = 0
            SSL = 1
            SSH = 2
        End Enum

        ''' <summary>
        ''' Undetermined gets the implicit value 0 and is the default for both constructors; the
        ''' later members count up from 1 in declaration order.
        ''' </summary>
        Enum TransportCommandOptions
            Undetermined
            TestConnection
            SingleFileUpload
            SingleFileDownload
            MultiFileUpload
            MultiFileDownload
            DeleteRemoteFile
            FileExists
            RetrieveAllRemoteFileNames
        End Enum

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        ''' <summary>
        ''' TransportClient holds no disposable members, so disposing only sets the flag and every
        ''' property keeps its value.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Shared helpers for the transfer types; module members are reachable without qualifying them
    ''' by the module name.
    ''' </summary>
    Public Module FtpModule
#Region "Enums"

        ''' <summary>
        ''' The values rise with each stage, from 0 for Connecting to 99 for Complete, so stages can
        ''' be compared by their numeric order.
        ''' </summary>
        Enum FileTransferState
            Connecting = 0
            Connected = 10
            Authenticating = 20
            Authenticated = 30
            Transferring = 50
            Transferred = 60
            Complete = 99
        End Enum

        Enum FtpSecurityOptions
            None = 0
            SSL = 1
            SSH = 2
        End Enum

        ''' <summary>
        ''' Acquire the integer value of the FtpSecurityOptions enum for evaluating FTP port addresses.
        ''' </summary>
        ''' <param name="security">The FtpSecurityOptions enum.</param>
        ''' <returns>Port address in bytes.</returns>
        Public Function AsByte(ByVal security As FtpSecurityOptions) As Byte
            ' CByte cannot overflow for the defined members, which are 0, 1 and 2; SSH, for
            ' example, returns 2.
            Return CByte(security)
        End Function

        ''' <summary>
        ''' Maps the defined boolean property of the transport metadata file to the structured transport protocol.
        ''' </summary>
        ''' <param name="binary">True = SSL; False = None</param>
        ''' <returns>TransportProtocol</returns>
        Public Function ToTransportProtocol(binary As Boolean) As TransportClient.TransportProtocol
            ' Only None and SSL can result from this mapping; SSH is never produced from a
            ' boolean.
            Return If(binary = True, TransportClient.TransportProtocol.SSL, TransportClient.TransportProtocol.None)
        End Function

#End Region

    End Module

    ''' <summary>
    ''' Reports back with no file information.
    ''' </summary>
    Public Class EmptyTransportResult : Implements ITransportResult
#Region "Constructors and Destructors"

        ''' <summary>
        ''' Message and details default to empty strings rather than Nothing, so callers can read
        ''' them without a null check.
        ''' </summary>
        Public Sub New(isSuccessful As Boolean, Optional message As String = "", Optional details As String = "")
            Me.Succeeded = isSuccessful
            Me.Message = message
            Me.Details = details
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Succeeded is the only value every result kind sets from its constructor.
        ''' </summary>
        Public Property Succeeded As Boolean Implements ITransportResult.Succeeded
        Public Property Message As String Implements ITransportResult.Message
        Public Property Details As String Implements ITransportResult.Details

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        ''' <summary>
        ''' After disposal Message and Details are Nothing, while Succeeded keeps its last value.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

                Me.Message = Nothing
                Me.Details = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Carries the names of remote files with the success flag.
    ''' </summary>
    Public Class FilenameRetrievalTransportResult : Implements ITransportResult
#Region "Constructors and Destructors"

        ''' <summary>
        ''' The constructor sets neither Message nor Details, so both stay Nothing unless a caller
        ''' assigns them.
        ''' </summary>
        Public Sub New(isSuccessful As Boolean, filenames As List(Of String))
            Me.Succeeded = isSuccessful
            ' The list is stored by reference, so later changes the caller makes to it show up in
            ' Filenames.
            Me.Filenames = filenames
        End Sub

#End Region

#Region "Properties"

        Public Property Succeeded As Boolean Implements ITransportResult.Succeeded
        Public Property Filenames As List(Of String)
        Public Property Message As String Implements ITransportResult.Message
        Public Property Details As String Implements ITransportResult.Details

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

                ' Setting Filenames to Nothing only drops this object's reference; the list itself
                ' keeps its items for any other holder.
                Me.Filenames = Nothing
                Me.Message = Nothing
                Me.Details = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Carries the statistics object of a multi-file transfer along with the flag and texts.
    ''' </summary>
    Public Class MultiFileTransportResult : Implements ITransportResult
#Region "Constructors and Destructors"

        ''' <summary>
        ''' Stats is stored as given and may be Nothing; nothing here checks it.
        ''' </summary>
        Public Sub New(isSuccessful As Boolean, stats As ComponentPro.IO.FileSystemTransferStatistics, Optional message As String = "", Optional details As String = "")
            Me.Succeeded = isSuccessful
            Me.Stats = stats
            Me.Message = message
            Me.Details = details
        End Sub

#End Region

#Region "Properties"

        Public Property Succeeded As Boolean Implements ITransportResult.Succeeded
        Public Property Stats As FileSystemTransferStatistics
        Public Property Message As String Implements ITransportResult.Message
        Public Property Details As String Implements ITransportResult.Details

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

                ' Only the reference is dropped; the statistics object is not changed.
                Me.Stats = Nothing
                Me.Message = Nothing
                Me.Details = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Reports one file by name.
    ''' </summary>
    Public Class SingleFileTransportResult : Implements ITransportResult
#Region "Constructors and Destructors"

        ''' <summary>
        ''' When no filename is supplied, Filename holds the text "Filename_Not_Identified" instead
        ''' of an empty string. Message and Details are not set and remain Nothing.
        ''' </summary>
        Public Sub New(isSuccessful As Boolean, Optional filename As String = "Filename_Not_Identified")
            Me.Succeeded = isSuccessful
            Me.Filename = filename
        End Sub

#End Region

#Region "Properties"

        Public Property Succeeded As Boolean Implements ITransportResult.Succeeded
        Public Property Filename As String
        Public Property Message As String Implements ITransportResult.Message
        Public Property Details As String Implements ITransportResult.Details

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

                ' Filename becomes Nothing, so reading it after disposal no longer yields the
                ' default text.
                Me.Filename = Nothing
                Me.Message = Nothing
                Me.Details = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Used when an outcome fits no other result kind.
    ''' </summary>
    Public Class UnexpectedTransportResult : Implements ITransportResult
#Region "Constructors and Destructors"

        ''' <summary>
        ''' Its defaults are non-empty texts, unlike EmptyTransportResult, so a result built from
        ''' the flag alone still carries a readable message and details.
        ''' </summary>
        Public Sub New(isSuccessful As Boolean, Optional message As String = "Unexpected result", Optional details As String = "No details provided.")
            Me.Succeeded = isSuccessful
            Me.Message = message
            Me.Details = details
        End Sub

#End Region

#Region "Properties"

        Public Property Succeeded As Boolean Implements ITransportResult.Succeeded
        Public Property Message As String Implements ITransportResult.Message
        Public Property Details As String Implements ITransportResult.Details

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant disposals

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

                ' As with the other result kinds, disposal clears the texts but leaves Succeeded
                ' unchanged.
                Me.Message = Nothing
                Me.Details = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

End Namespace
