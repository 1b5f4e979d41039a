Imports Tormevo.Framework.Network
Imports Tormevo.Framework.Network.FileTransfer

''' <summary>
''' Starts an FTP server (Debian's python3-pyftpdlib) and an SFTP server (Servers/sftp_server.py over
''' python3-asyncssh) on localhost, each serving its own temporary folder.
''' </summary>
Public NotInheritable Class LocalFileServers
    Implements IDisposable

    ''' <summary>
    ''' Credentials shared by both servers and the tests. The FTP server takes them as -u and -P
    ''' options, and the SFTP script as positional arguments.
    ''' </summary>
    Public Const User As String = "clinic"
    Public Const Password As String = "transfer-pw"
    ''' <summary>
    ''' Field initialisers run before the constructor body, so the ports and root folders exist by
    ''' the time New starts the servers.
    ''' </summary>
    Public ReadOnly FtpPort As Integer = MailTests.FreePort()
    Public ReadOnly SftpPort As Integer = MailTests.FreePort()
    Public ReadOnly FtpRoot As String = NewFolder()
    Public ReadOnly SftpRoot As String = NewFolder()
    ''' <summary>
    ''' Processes added by Start and ended in Dispose.
    ''' </summary>
    Private ReadOnly m_Servers As New List(Of Process)

    Public Sub New()
        ' Each server serves an "in" folder, which the tests use as their remote directory.
        IO.Directory.CreateDirectory(IO.Path.Combine(FtpRoot, "in"))
        IO.Directory.CreateDirectory(IO.Path.Combine(SftpRoot, "in"))
        ' For pyftpdlib, -w grants write permission, which uploads and deletes need; -d sets the
        ' served folder.
        Start($"-m pyftpdlib -i localhost -p {FtpPort} -w -d {FtpRoot} -u {User} -P {Password}", FtpPort)
        ' The SFTP script sits in a Servers folder beside the test binaries and takes the port,
        ' root, user and password in that order.
        Start($"{IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Servers", "sftp_server.py")} {SftpPort} {SftpRoot} {User} {Password}", SftpPort)
    End Sub

    Private Shared Function NewFolder() As String
        ' Assigning to the function name sets the return value; a hyphen-free GUID gives a fresh
        ' folder under the temp path.
        NewFolder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(NewFolder)
    End Function

    ''' <summary>
    ''' Starts python with the arguments and returns only once a TCP connection to the port
    ''' succeeds, so the fixture is ready only after the server listens.
    ''' </summary>
    Private Sub Start(arguments As String, port As Integer)
        Const python = "/usr/bin/python3"
        If Not IO.File.Exists(python) Then Throw New InvalidOperationException("The file-transfer tests need Debian's python3 with python3-pyftpdlib and python3-asyncssh.")
        ' UseShellExecute must be False for the output streams to be redirected.
        m_Servers.Add(Process.Start(New ProcessStartInfo(python, arguments) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}))
        ' Polls every 100 ms for up to 20 seconds.
        Dim deadline = Date.Now.AddSeconds(20)
        Do
            Try
                Using client As New Net.Sockets.TcpClient("localhost", port)
                    ' A successful connection means the server is listening; the client is closed
                    ' at once.
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException When Date.Now < deadline AndAlso Not m_Servers.Last().HasExited
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Kills each server still running, waits up to five seconds for it, then removes both served
    ''' folders with their contents.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each server In m_Servers
            If Not server.HasExited Then server.Kill()
            server.WaitForExit(5000)
        Next
        IO.Directory.Delete(FtpRoot, True)
        IO.Directory.Delete(SftpRoot, True)
    End Sub
End Class

''' <summary>
''' xUnit's class fixture shares one LocalFileServers instance across this class's tests. The
''' constructor and Dispose here run per test, so each test gets its own local folder.
''' </summary>
Public Class FileTransferTests
    Implements IClassFixture(Of LocalFileServers), IDisposable

    Private ReadOnly m_Servers As LocalFileServers
    Private ReadOnly m_Local As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New(servers As LocalFileServers)
        m_Servers = servers
        IO.Directory.CreateDirectory(m_Local)
        ' The source file uses LF endings, and the download check compares the text exactly.
        IO.File.WriteAllText(IO.Path.Combine(m_Local, "visits.csv"), "id,name" & vbLf & "1,Jane" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(m_Local, True)
    End Sub

    <Fact>
    Public Sub Ftp_SendListGetAndDelete()
        Dim s = m_Servers
        ' Uploads into "in"; the served root is then checked directly to confirm the file arrived.
        FTP.SendFile(IO.Path.Combine(m_Local, "visits.csv"), "localhost", s.FtpPort, LocalFileServers.User, LocalFileServers.Password, "in", False)
        Assert.True(IO.File.Exists(IO.Path.Combine(s.FtpRoot, "in", "visits.csv")))
        ' A non-CSV file written straight into the served folder gives the name filters something
        ' to exclude.
        IO.File.WriteAllText(IO.Path.Combine(s.FtpRoot, "in", "notes.txt"), "x")

        ' With the pattern \.csv$, only visits.csv matches.
        Assert.Equal({"visits.csv"}, FTP.GetAllFileNames("in", "\.csv$", "localhost", s.FtpPort, LocalFileServers.User, LocalFileServers.Password, False))
        ' Only visits.csv contains "csv", so a count of 2 shows the extra True and "^notes"
        ' arguments admitting notes.txt as well.
        Assert.Equal(2, FTP.GetAllFileNames("in", "csv", "localhost", s.FtpPort, LocalFileServers.User, LocalFileServers.Password, False, True, "^notes").Count)

        ' GetFile returns the local path it wrote, here inside a "down" subfolder.
        Dim downloaded = FTP.GetFile("visits.csv", IO.Path.Combine(m_Local, "down"), "localhost", s.FtpPort, LocalFileServers.User, LocalFileServers.Password, "in", False)
        Assert.Equal("id,name" & vbLf & "1,Jane" & vbLf, IO.File.ReadAllText(downloaded))

        ' A successful delete reports FileActionOK, and the file is gone from the served folder.
        Assert.Equal(Net.FtpStatusCode.FileActionOK, FTP.DeleteFile("visits.csv", "localhost", s.FtpPort, LocalFileServers.User, LocalFileServers.Password, "in", False))
        Assert.False(IO.File.Exists(IO.Path.Combine(s.FtpRoot, "in", "visits.csv")))
        ' A wrong password surfaces as WebException.
        Assert.Throws(Of Net.WebException)(Function() FTP.GetFile("visits.csv", m_Local, "localhost", s.FtpPort, LocalFileServers.User, "wrong", "in", False))
        ' Port 0 is refused with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() FTP.SendFile("x", "localhost", 0, "u", "p", "in", False))
    End Sub

    <Fact>
    Public Sub Sftp_UploadListDownloadAndDelete()
        Dim s = m_Servers
        ' The SFTP calls take host, port, credentials and remote folder first; this one copies
        ' local visits.csv to remote upload.csv.
        Dim up = FTP.UploadFileSFTP("localhost", s.SftpPort, LocalFileServers.User, LocalFileServers.Password, "/in", "upload.csv", m_Local, "visits.csv")
        Assert.True(up.Succeeded)
        ' The result is a SingleFileTransportResult whose Filename is the remote folder and the
        ' name joined with a slash.
        Assert.Equal("/in/upload.csv", CType(up, SingleFileTransportResult).Filename)
        Assert.True(IO.File.Exists(IO.Path.Combine(s.SftpRoot, "in", "upload.csv")))
        IO.File.WriteAllText(IO.Path.Combine(s.SftpRoot, "in", "notes.txt"), "x")

        ' The listing returns a FilenameRetrievalTransportResult, and its names are sorted before
        ' comparing because the order is not fixed.
        Dim all = CType(FTP.GetAllRemoteFileNamesSFTP("localhost", s.SftpPort, LocalFileServers.User, LocalFileServers.Password, "/in"), FilenameRetrievalTransportResult)
        Assert.Equal({"notes.txt", "upload.csv"}, all.Filenames.OrderBy(Function(n) n))
        ' The upper-case pattern \.CSV$ still matches upload.csv, so this name match ignores case.
        Assert.Equal({"upload.csv"}, FTP.GetRemoteFileNamesByPatternSFTP("localhost", s.SftpPort, LocalFileServers.User, LocalFileServers.Password, "/in", "\.CSV$", ""))

        ' The download to copy.csv must equal the original local file's text.
        Assert.True(FTP.DownloadFileSFTP("localhost", s.SftpPort, LocalFileServers.User, LocalFileServers.Password, "/in", "upload.csv", m_Local, "copy.csv").Succeeded)
        Assert.Equal(IO.File.ReadAllText(IO.Path.Combine(m_Local, "visits.csv")), IO.File.ReadAllText(IO.Path.Combine(m_Local, "copy.csv")))

        Assert.True(FTP.DeleteRemoteFileSFTP("localhost", s.SftpPort, LocalFileServers.User, LocalFileServers.Password, "/in", "upload.csv").Succeeded)
        Assert.False(IO.File.Exists(IO.Path.Combine(s.SftpRoot, "in", "upload.csv")))
        ' Any exception type is accepted for a failed SFTP login.
        Assert.ThrowsAny(Of Exception)(Function() FTP.GetAllRemoteFileNamesSFTP("localhost", s.SftpPort, LocalFileServers.User, "wrong", "/in"))
    End Sub

    <Fact>
    Public Sub TransportClient_BuildsAnFtpUriFromAHostWithoutScheme()
        Assert.Equal("ftp://localhost/in", New TransportClient(remoteHost:="localhost", remoteRelativeDirectory:="in").RemoteUri.ToString())
        ' An empty host yields no URI rather than an exception.
        Assert.Null(New TransportClient(remoteHost:="").RemoteUri)
    End Sub

End Class
