' Offers remote file operations in two styles behind one static class. The SFTP-named methods
' check their own arguments and then hand off to ProcessRequest, which joins directory and file
' names, builds a ComponentProUltimateFtpClient and returns the ITransportResult from
' ComponentProUltimateFtpService. SendFile, GetFile, DeleteFile and GetAllFileNames instead build
' an ftp URI from address, port, directory and name and issue one FtpWebRequest each. Both styles
' validate connection arguments first, and both listing paths reduce raw names with
' MatchFileNameBasedOnPatterns. SendFile, DeleteFile and GetAllFileNames set the process-wide
' certificate validation callback before their requests.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports Tormevo.Framework.Network.FileTransfer

Namespace Network
Public NotInheritable Class FTP

#Region "Constants"

	''' <summary>
	''' Scheme prefix that URI-building methods add when missing and that GetFtpUri strips before
	''' adding back, so it appears exactly once.
	''' </summary>
	Public Const FtpPrefix As String = "ftp://"

#End Region

	''' <summary>
	''' Private constructor keeps the class as a holder of shared members only; it cannot be
	''' instantiated.
	''' </summary>
	Private Sub New()
	End Sub

#Region "Validations"

	''' <summary>
	''' Shared guard for the connection arguments every request needs; the remote path argument
	''' receives a directory from every caller in this class.
	''' </summary>
	Private Shared Sub ValidateRequiredFtpParameters(ftpAddress As String, ftpPort As Integer, userName As String, password As String, remoteFilePath As String)
		ValidateFtpParameter(ftpAddress, "ftpAddress (required)")
		' Rejects negative ports as well as zero, despite the message wording.
		If ftpPort <= 0 Then
			Throw New ArgumentException("Invalid FTP parameter: ftpPort, value cannot be zero.")
		End If
		ValidateFtpParameter(userName, "userName (required)")
		ValidateFtpParameter(password, "password (required)")
		ValidateFtpParameter(remoteFilePath, "remoteFilePath (required)")
	End Sub

	''' <summary>
	''' Null, empty and whitespace-only strings all throw ArgumentException naming the parameter, so
	''' callers fail before any network work.
	''' </summary>
	Private Shared Sub ValidateFtpParameter(parameter As String, parameterName As String)
		If String.IsNullOrWhiteSpace(parameter) Then
			Throw New ArgumentException($"Invalid FTP parameter: {parameterName}, value cannot be Nothing.")
		End If
	End Sub

#End Region

#Region "SFTP functions"

	''' <summary>
	''' Central dispatcher for the SFTP-named methods: it validates the connection, turns
	''' directories into full paths for commands that target one file, and returns whatever the
	''' service's Process yields. The untouched remoteFilename is still passed to the client
	''' separately.
	''' </summary>
	Private Shared Function ProcessRequest(host As String, port As Integer, username As String, password As String, remoteDirectory As String, remoteFilename As String, localDirectory As String, localFilename As String, transportCommand As TransportClient.TransportCommandOptions, Optional newFilenamePrefix As String = "", Optional newFilenameSuffix As String = "") As Framework.Network.FileTransfer.ITransportResult
		Dim methodName As String = $"{NameOf(ProcessRequest)}()"

		ValidateRequiredFtpParameters(host, port, username, password, remoteDirectory)
		' Example for a single-file command: remoteDirectory "in" with remoteFilename "a.txt"
		' becomes "in/a.txt", and localDirectory "C:\dl" with "a.txt" becomes "C:\dl\a.txt" via
		' Path.Combine.
		Select Case transportCommand
			Case TransportClient.TransportCommandOptions.SingleFileUpload, TransportClient.TransportCommandOptions.SingleFileDownload
				localDirectory = System.IO.Path.Combine(localDirectory, localFilename)
				remoteDirectory = $"{remoteDirectory}/{remoteFilename}"
			' Delete and existence checks touch only the server, so the local directory is left as
			' given.
			Case TransportClient.TransportCommandOptions.DeleteRemoteFile, TransportClient.TransportCommandOptions.FileExists
				remoteDirectory = $"{remoteDirectory}/{remoteFilename}"
			' Connection tests and listings work on the directory itself, so no file name is
			' appended.
			Case TransportClient.TransportCommandOptions.TestConnection, TransportClient.TransportCommandOptions.RetrieveAllRemoteFileNames
				'nothing to be done here.
			Case Else
				Throw New Exception($"{methodName} is not configured for 'TransportClient.TransportCommand' value: '{transportCommand.ToString()}'.")
		End Select
		' The protocol argument is always TransportProtocol.None from this class.
		Dim ftpClient As New FileTransfer.ComponentProUltimateFtpClient(host, port, remoteDirectory, localDirectory, username, password, transportCommand, TransportClient.TransportProtocol.None, remoteFilename, newFilenamePrefix, newFilenameSuffix)
		Return New ComponentProUltimateFtpService(ftpClient).Process
	End Function

	''' <summary>
	''' Test connectivity to SFTP.
	''' </summary>
	''' <param name="host"></param>
	''' <param name="port"></param>
	''' <param name="username"></param>
	''' <param name="password"></param>
	''' <param name="remoteInputDirectory"></param>
	''' <param name="remoteOutputDirectory"></param>
	''' <returns></returns>
	Public Shared Function TestConnection(
		host As String,
		port As Integer,
		username As String,
		password As String,
		remoteInputDirectory As String,
		remoteOutputDirectory As String
		) As FileTransfer.ITransportResult

		' The output directory travels in the newFilenameSuffix slot and the prefix is Nothing;
		' the fixed file name and local directory are placeholders, as the TestConnection branch
		' leaves both paths unchanged.
		Return ProcessRequest(host:=host,
						   port:=port,
						   username:=username,
						   password:=password,
						   remoteDirectory:=remoteInputDirectory,
						   remoteFilename:="test.txt",
						   localDirectory:="C:\\FTP\\From\\",
						   localFilename:="test.txt",
						   transportCommand:=FileTransfer.TransportClient.TransportCommandOptions.TestConnection,
						   newFilenamePrefix:=Nothing,
						   newFilenameSuffix:=remoteOutputDirectory)
	End Function

	Public Shared Function UploadFileSFTP(
		host As String,
		port As Integer,
		username As String,
		password As String,
		remoteDirectory As String,
		remoteFilename As String,
		localDirectory As String,
		localFilename As String
		) As Framework.Network.FileTransfer.ITransportResult

		' ProcessRequest does not check file names, so single-file commands check them here before
		' any connection is made.
		ValidateFtpParameter(remoteFilename, "remoteFilename")
		ValidateFtpParameter(localFilename, "localFilename")

		Return ProcessRequest(host:=host,
					port:=port,
					username:=username,
					password:=password,
					remoteDirectory:=remoteDirectory,
					remoteFilename:=remoteFilename,
					localDirectory:=localDirectory,
					localFilename:=localFilename,
					transportCommand:=FileTransfer.TransportClient.TransportCommandOptions.SingleFileUpload)

	End Function

	Public Shared Function DownloadFileSFTP(host As String,
		port As Integer,
		username As String,
		password As String,
		remoteDirectory As String,
		remoteFilename As String,
		localDirectory As String,
		localFilename As String) As Framework.Network.FileTransfer.ITransportResult

		' Both names are needed because ProcessRequest joins each to its directory for a download.
		ValidateFtpParameter(remoteFilename, "remoteFilename")
		ValidateFtpParameter(localFilename, "localFilename")

		Return ProcessRequest(host:=host,
					port:=port,
					username:=username,
					password:=password,
					remoteDirectory:=remoteDirectory,
					remoteFilename:=remoteFilename,
					localDirectory:=localDirectory,
					localFilename:=localFilename,
					transportCommand:=FileTransfer.TransportClient.TransportCommandOptions.SingleFileDownload)

	End Function

	Public Shared Function DeleteRemoteFileSFTP(host As String,
		port As Integer,
		username As String,
		password As String,
		remoteDirectory As String,
		remoteFilename As String) As Framework.Network.FileTransfer.ITransportResult

		' Empty local values are harmless: the DeleteRemoteFile branch never combines local paths.
		ValidateFtpParameter(remoteFilename, "remoteFilename")

		Return ProcessRequest(host:=host,
					port:=port,
					username:=username,
					password:=password,
					remoteDirectory:=remoteDirectory,
					remoteFilename:=remoteFilename,
					localDirectory:="",
					localFilename:="",
					transportCommand:=FileTransfer.TransportClient.TransportCommandOptions.DeleteRemoteFile)

	End Function

	Public Shared Function GetAllRemoteFileNamesSFTP(host As String,
		port As Integer,
		username As String,
		password As String,
		remoteDirectory As String) As Framework.Network.FileTransfer.ITransportResult


		' No filter is applied; the raw result from the service is returned as-is.
		Return ProcessRequest(host:=host,
					port:=port,
					username:=username,
					password:=password,
					remoteDirectory:=remoteDirectory,
					remoteFilename:="",
					localDirectory:="",
					localFilename:="",
					transportCommand:=FileTransfer.TransportClient.TransportCommandOptions.RetrieveAllRemoteFileNames)

	End Function

	Public Shared Function GetRemoteFileNamesByPatternSFTP(host As String,
			port As Integer,
			username As String,
			password As String,
			remoteDirectory As String,
			fileNamePattern As String,
			fileNamePatternAlternate As String) As List(Of String)

		' Only the first pattern is required; an empty alternate pattern is ignored by the
		' matcher.
		ValidateFtpParameter(fileNamePattern, "fileNamePattern")

		Dim filteredFileNames As New List(Of String)
		Dim transportResult = ProcessRequest(host:=host,
					port:=port,
					username:=username,
					password:=password,
					remoteDirectory:=remoteDirectory,
					remoteFilename:="",
					localDirectory:="",
					localFilename:="",
					transportCommand:=FileTransfer.TransportClient.TransportCommandOptions.RetrieveAllRemoteFileNames)
		' CType throws InvalidCastException if the service returns any result type other than
		' FilenameRetrievalTransportResult for a listing.
		Dim filenameTransportResult = CType(transportResult, FilenameRetrievalTransportResult)

		For Each filename In filenameTransportResult.Filenames
			' The matcher returns only the last path segment, so entries like "in/a.csv" are added
			' as "a.csv"; non-matching entries come back empty and are dropped.
			Dim matchedFilename = MatchFileNameBasedOnPatterns(filename, fileNamePattern, fileNamePatternAlternate)
			If Not String.IsNullOrWhiteSpace(matchedFilename) Then filteredFileNames.Add(matchedFilename)
		Next

		Return filteredFileNames

	End Function

#End Region

	''' <summary>
	''' Builds an ftp Uri by plain concatenation, so the caller supplies the separators. Example:
	''' host "srv", fileDirectory "/in/", fileName "a.txt" join to "srv/in/a.txt", and the prefix is
	''' then put in front.
	''' </summary>
	Public Shared Function GetFtpUri(ByVal fileDirectory As String, Optional ByVal host As String = "", Optional ByVal fileName As String = "") As Uri
		host = If(host, "")
		fileName = If(fileName, "")
		Dim path As String = host & fileDirectory & fileName
		' Replace removes every occurrence of the prefix in the joined text, not just a leading
		' one, before it is added back once.
		path = path.Replace(FtpPrefix, "") 'Remove prefix if it was passed in as part of the FTP address.
		Return New Uri(String.Format("{0}{1}", FtpPrefix, path))
	End Function

	''' <summary>
	''' Returns False for a missing file, and also when the path names a directory, since
	''' FileInfo.Exists is true only for files.
	''' </summary>
	Public Shared Function LocalFileExists(fullyQualifiedLocalFilePathAndName As String) As Boolean
		Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(fullyQualifiedLocalFilePathAndName)

		Return fileInfo.Exists
	End Function

	''' <summary>
	''' Sends a file to the destination FTP site that is accessed by the UserName and Password in the URL
	''' </summary>
	''' <param name="LocalFilePath">Path to the file to be sent</param>
	''' <param name="FTPAddress">URL of the FTP site that the file is being sent to</param>
	''' <param name="UserName">UserName used to access the FTP site</param>
	''' <param name="Password">Password used to access the FTP site</param>
	''' <param name="EnableSSL">Do we want to send the file over a secure connection?</param>
	''' <remarks></remarks>
	Public Shared Sub SendFile(LocalFilePath As String, FTPAddress As String, Port As Integer, UserName As String, Password As String, RemoteDirectory As String, EnableSSL As Boolean)
		' Upload over FtpWebRequest: the URI is the address, then ":port", then "/directory/file
		' name", and the local file is streamed into the request in 2048-byte chunks.
		Dim bytesRead As Integer

		ValidateRequiredFtpParameters(ftpAddress:=FTPAddress, ftpPort:=Port, userName:=UserName, password:=Password, remoteFilePath:=RemoteDirectory)
		ValidateFtpParameter(parameter:=LocalFilePath, parameterName:="LocalFilePath")

		Dim _filePath As String = FTPAddress

		' The prefix check is case-sensitive, so an address already starting with an upper-case
		' scheme gets a second prefix.
		If Not _filePath.StartsWith(FtpPrefix) Then
			_filePath = FtpPrefix + _filePath
		End If

		' The address must carry no port or path of its own. Example: address "srv", port 21,
		' directory "in", local "C:\out\a.txt" give the prefix plus "srv:21/in/a.txt".
		_filePath = $"{_filePath}:{Port}"

		_filePath = $"{_filePath}/{RemoteDirectory}/{Path.GetFileName(LocalFilePath)}"

		Dim requestUri = New Uri(_filePath)
		' This assignment is process-wide and applies to every later HTTPS or FTPS request in the
		' application domain, not only this one.
		ServicePointManager.ServerCertificateValidationCallback = AddressOf TormevoX509Validator.CertificateValidationCallBack

		Dim fInfo As FileInfo = New FileInfo(LocalFilePath)
		Dim buffer(2047) As Byte

		Dim request As FtpWebRequest = DirectCast(WebRequest.Create(requestUri), FtpWebRequest)
		request.Credentials = New NetworkCredential(UserName, Password)
		' Setting Proxy to Nothing bypasses any default proxy, and KeepAlive False closes the
		' control connection after this request.
		request.Proxy = Nothing
		request.KeepAlive = False
		request.Method = "STOR"
		' The declared length comes from the file size at this point, so the stream below is
		' expected to supply exactly that many bytes.
		request.ContentLength = fInfo.Length
		request.EnableSsl = EnableSSL

		Using fs As FileStream = fInfo.OpenRead()
			Using strm As Stream = request.GetRequestStream()

				' The loop continues only while a read fills the whole buffer; the first shorter
				' read, including a zero-byte read at end of file, is written and then ends the
				' loop.
				Do
					bytesRead = fs.Read(buffer, 0, 2048)
					strm.Write(buffer, 0, bytesRead)
				Loop While Not bytesRead < 2048

			End Using
		End Using

	End Sub
	''' <summary>
	''' Downloads one remote file into DownloadFilePath and returns the local path written. Unlike
	''' SendFile and DeleteFile, it does not assign the certificate callback and relies on whatever
	''' is already set.
	''' </summary>
	Public Shared Function GetFile(FileName As String, DownloadFilePath As String, FTPAddress As String, Port As Integer, UserName As String, Password As String, RemoteDirectory As String, EnableSSL As Boolean) As String
		ValidateRequiredFtpParameters(ftpAddress:=FTPAddress, ftpPort:=Port, userName:=UserName, password:=Password, remoteFilePath:=RemoteDirectory)
		ValidateFtpParameter(parameter:=FileName, parameterName:="FileName")
		ValidateFtpParameter(parameter:=DownloadFilePath, parameterName:="DownloadFilePath")

		Dim _filePath As String = FTPAddress

		If Not _filePath.StartsWith(FtpPrefix) Then
			_filePath = FtpPrefix + _filePath
		End If

		_filePath = $"{_filePath}:{Port}"

		' Only the last segment of FileName is used, so "x/a.txt" requests "directory/a.txt".
		_filePath = _filePath & "/" & RemoteDirectory & "/" & System.IO.Path.GetFileName(FileName)

		Dim requestUri As Uri = New Uri(_filePath)
		Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(requestUri), FtpWebRequest)
		request.Credentials = New NetworkCredential(UserName, Password)
		request.KeepAlive = False
		request.Proxy = Nothing
		request.Method = "RETR"
		request.EnableSsl = EnableSSL

		' Example: DownloadFilePath "C:\in" with FileName "x/a.txt" gives "C:\in\a.txt"; a missing
		' target folder is created first.
		Dim newFilePath As String = DownloadFilePath & "\" & System.IO.Path.GetFileName(FileName)
		If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(newFilePath)) Then
			System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(newFilePath))
		End If
		Using response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
			Using responseStream As Stream = response.GetResponseStream()
				' FileMode.Create overwrites any existing local file with the same name.
				Using writeStream As FileStream = New FileStream(newFilePath, FileMode.Create, FileAccess.Write)
					Dim buffer(2047) As Byte
					Dim readCount As Integer = 0

					' Reading stops on the first zero-byte read; the last pass writes zero bytes,
					' which changes nothing.
					Do
						readCount = responseStream.Read(buffer, 0, buffer.Length)
						writeStream.Write(buffer, 0, readCount)
					Loop While readCount <> 0
				End Using
			End Using
		End Using

		Return newFilePath

	End Function

	''' <summary>
	''' Deletes a remote file from an FTP server if the file is present
	''' </summary>
	''' <param name="RemoteFilePath">Remote file path to the file to be deleted</param>
	''' <param name="FTPAddress">URL of the FTP site that contains the file to be deleted</param>
	''' <param name="UserName">UserName for the authentication of the FTP transaction</param>
	''' <param name="Password">Password for the authentication of the FTP transaction</param>
	''' <param name="EnableSSl">Use SSL over a secure FTP connection</param>
	''' <returns>A file transfer protocol status code.</returns>
	Public Shared Function DeleteFile(RemoteFilePath As String, FTPAddress As String, Port As Integer, UserName As String, Password As String, RemoteDirectory As String, EnableSSl As Boolean) As FtpStatusCode
		' Stays Undefined only if no response is obtained; FtpWebRequest reports error replies as
		' a WebException from GetResponse, so a returned value comes from a completed DELE.
		Dim statusCode As FtpStatusCode = FtpStatusCode.Undefined

		ValidateRequiredFtpParameters(ftpAddress:=FTPAddress, ftpPort:=Port, userName:=UserName, password:=Password, remoteFilePath:=RemoteDirectory)
		ValidateFtpParameter(parameter:=RemoteFilePath, parameterName:="RemoteFilePath")

		Dim _filePath As String = FTPAddress

		If Not _filePath.StartsWith(FtpPrefix) Then
			_filePath = FtpPrefix + _filePath
		End If

		_filePath = $"{_filePath}:{Port}"

		' RemoteFilePath contributes only its file name; the directory comes from RemoteDirectory.
		_filePath = _filePath & "/" & RemoteDirectory & "/" & Path.GetFileName(RemoteFilePath)

		Dim Uri = New Uri(_filePath)
		Dim request = CType(FtpWebRequest.Create(Uri), FtpWebRequest)
		request.Credentials = New NetworkCredential(UserName, Password)
		request.KeepAlive = False
		request.Proxy = Nothing
		request.EnableSsl = EnableSSl
		request.Method = "DELE"

		ServicePointManager.ServerCertificateValidationCallback = AddressOf TormevoX509Validator.CertificateValidationCallBack

		Using response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
			statusCode = response.StatusCode
		End Using

		Return statusCode
	End Function

	''' <summary>
	''' Lists a remote directory with NLST and keeps names matching either regular-expression
	''' pattern. The optional Binary flag sets the transfer type for the listing.
	''' </summary>
	Public Shared Function GetAllFileNames(RemoteDirectoryPath As String, FileNamePattern As String, FTPAddress As String, Port As Integer, UserName As String, Password As String, EnableSSL As Boolean, Optional Binary As Boolean = False, Optional AdditionalFileNamePattern As String = Nothing) As List(Of String)
		Dim fileNames As New List(Of String)

		ValidateRequiredFtpParameters(ftpAddress:=FTPAddress, ftpPort:=Port, userName:=UserName, password:=Password, remoteFilePath:=RemoteDirectoryPath)

		Dim _filePath As String = FTPAddress

		If Not _filePath.StartsWith(FtpPrefix) Then
			_filePath = FtpPrefix + _filePath
		End If

		_filePath = $"{_filePath}:{Port}"

		' No trailing file name: the URI addresses the directory itself, which is what NLST lists.
		_filePath = _filePath & "/" & RemoteDirectoryPath

		Dim Uri = New Uri(_filePath)
		Dim request = CType(FtpWebRequest.Create(Uri), FtpWebRequest)
		request.Credentials = New NetworkCredential(UserName, Password)
		request.KeepAlive = False
		request.UseBinary = Binary
		request.Proxy = Nothing
		request.Method = "NLST"
		request.EnableSsl = EnableSSL

		ServicePointManager.ServerCertificateValidationCallback = AddressOf TormevoX509Validator.CertificateValidationCallBack

		Using ftpResponse As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
			Using ftpStream As Stream = ftpResponse.GetResponseStream()
				' The whole listing is buffered in memory before parsing, so very large
				' directories are held entirely in memory.
				Using ftpMemStream As MemoryStream = New MemoryStream()
					Dim buff(2047) As Byte
					Dim byteCount As Integer = 0

					Do
						byteCount = ftpStream.Read(buff, 0, buff.Length)
						ftpMemStream.Write(buff, 0, byteCount)
					Loop While byteCount <> 0

					ftpMemStream.Flush()
					' Rewinding is required; without it the reader would start at the end of the
					' buffered data and see an empty listing.
					ftpMemStream.Position = 0

					Dim allDownloadAbleFiles As String()

					Using reader As StreamReader = New StreamReader(ftpMemStream)
						' Splitting on CR and LF as separate characters turns each CRLF into a
						' name plus an empty entry; those empty entries are discarded after
						' matching.
						allDownloadAbleFiles = reader.ReadToEnd().Split(vbCrLf.ToCharArray)
					End Using

					For Each File In allDownloadAbleFiles
						Dim matchedFileName As String = MatchFileNameBasedOnPatterns(File, FileNamePattern, AdditionalFileNamePattern)
						If Not String.IsNullOrWhiteSpace(matchedFileName) Then fileNames.Add(matchedFileName) 'dont add garbage to the list.
					Next
				End Using
			End Using
		End Using

		' The entries were already filtered on entry, so this second whitespace filter leaves the
		' list unchanged.
		Return fileNames.Where(Function(f) Not String.IsNullOrWhiteSpace(f)).ToList
	End Function

	''' <summary>
	''' Returns the first pattern matching filename in the case of a filenameA accommodate for an option (alternate filename pattern).
	''' </summary>
	''' <param name="fileName">Filename to evaluate against patterns.</param>
	''' <param name="filePatternOne">Filename pattern to test fileName against.</param>
	''' <param name="filePatternTwo">Filename pattern to test fileName against.</param>
	Private Shared Function MatchFileNameBasedOnPatterns(fileName As String, filePatternOne As String, filePatternTwo As String) As String
		' Returns the bare file name when it matches, otherwise an empty string, which callers
		' treat as "skip".
		Dim matchedFileName As String = String.Empty
		' Example: "in/data/a.csv" splits into three parts and "a.csv" is tested; a name with no
		' "/" is tested whole.
		Dim matchedFileNameArray = fileName.Split("/".ToCharArray) 'The file name is really the last element of the filepath.
		Dim justFileName = matchedFileNameArray(matchedFileNameArray.Length - 1) 'shows the file name only

		' Patterns are case-insensitive .NET regular expressions, unanchored unless they anchor
		' themselves, so "csv" also matches "a.csv.bak". A malformed pattern throws
		' ArgumentException from Regex.
		If Regex.IsMatch(justFileName, filePatternOne, RegexOptions.IgnoreCase) OrElse (Not String.IsNullOrEmpty(filePatternTwo) AndAlso Regex.IsMatch(justFileName, filePatternTwo, RegexOptions.IgnoreCase)) Then
			'All characters before the last '/' are not wanted. The file name is really the last element.
			matchedFileName = justFileName
		End If

		Return matchedFileName
	End Function
End Class
End Namespace
