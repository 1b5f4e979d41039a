Imports System.Net.Mail
Imports netDumbster.smtp
Imports Tormevo.Framework.Network

Public Class MailTests

    <Fact>
    Public Sub Email_IsDeliveredToTheSmtpServer()
        ' netDumbster's server listens on a free local port and records the mail it receives; the
        ' Using block stops it at the end.
        Using server = SimpleSmtpServer.Start(FreePort())
            ' The overloads without a user name log on with the process's default credentials, which Mono's SmtpClient does not support.
            Email.Send("nurse@clinic.test", "system@clinic.test", "Reminder", "<b>Visit at 9</b>", "localhost", server.Configuration.Port, "user", "pass")
            Email.Send({New MailAddress("doctor@clinic.test")}, {New MailAddress("lab@clinic.test")}, Nothing, New MailAddress("system@clinic.test"),
                       "Results", "Ready", Nothing, False, "localhost", server.Configuration.Port, "user", "pass")
            ' An empty recipient string throws ArgumentNullException.
            Assert.Throws(Of ArgumentNullException)(Sub() Email.Send("", "system@clinic.test", "s", "b", "localhost", server.Configuration.Port, "user", "pass"))
            ' An empty recipient array is refused with ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() Email.Send(New MailAddress() {}, Nothing, Nothing, New MailAddress("system@clinic.test"), "s", "b", Nothing, False, "localhost", 25, "u", "p"))

            ' Delivery can finish after Send returns, so this polls for up to ten seconds until
            ' both messages arrive.
            Dim deadline = Date.Now.AddSeconds(10)
            While server.ReceivedEmailCount < 2 AndAlso Date.Now < deadline
                Threading.Thread.Sleep(50)
            End While
            ' Received mail is keyed by Subject, which works because the two subjects differ; a
            ' repeated subject would make ToDictionary throw.
            Dim received = server.ReceivedEmail.ToDictionary(Function(m) m.Headers("Subject"))
            Assert.Equal(2, received.Count)
            Assert.Equal("nurse@clinic.test", received("Reminder").ToAddresses.Single().ToString())
            ' The first overload sends the body as HTML, which shows as text/html in the raw data.
            Assert.Contains("text/html", received("Reminder").Data, StringComparison.OrdinalIgnoreCase)
            Assert.Contains("Cc: lab@clinic.test", received("Results").Data, StringComparison.OrdinalIgnoreCase)
        End Using
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the operating system pick a free loopback port, which is read and
    ''' then released for a server to bind.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    <Fact>
    Public Sub SerializeableMailMessage_RoundTrips()
        Using original As New MailMessage("from@clinic.test", "to@clinic.test", "Subject", "Body")
            original.IsBodyHtml = True
            original.Attachments.Add(New Attachment(New IO.MemoryStream({1, 2, 3}), "scan.pdf", "application/pdf"))
            ' The wrapper makes a MailMessage binary-serializable; the round trip keeps the
            ' subject, HTML flag, recipient and attachment.
            Dim bytes = Serialization.Binary.SerializeToByteArray(New SerializeableMailMessage(original))
            Using copy = CType(Serialization.Binary.Deserialize(bytes), SerializeableMailMessage).GetMailMessage()
                Assert.Equal("Subject", copy.Subject)
                Assert.True(copy.IsBodyHtml)
                Assert.Equal("to@clinic.test", copy.To.Single().Address)
                Dim attachment = copy.Attachments.Single()
                Assert.Equal("scan.pdf", attachment.Name)
                Assert.Equal("application/pdf", attachment.ContentType.MediaType)
                Using ms As New IO.MemoryStream()
                    ' The attachment's three bytes must come back intact.
                    attachment.ContentStream.CopyTo(ms)
                    Assert.Equal(New Byte() {1, 2, 3}, ms.ToArray())
                End Using
            End Using
        End Using
    End Sub

End Class
