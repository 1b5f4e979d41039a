' Builds and sends SMTP mail through a family of shared overloads on a class that cannot be
' instantiated. Every overload that takes string recipients and a server address checks its
' arguments first. It then turns recipients into MailAddressCollection objects with the private
' GetAddresses helpers and wraps an optional file path in a single Attachment. Finally it hands
' everything to one of the MailAddress-based core overloads with IsHtmlBody set to True. The cores
' check To and From again, fill a MailMessage through Collections.Combine, and send it with an
' SmtpClient built either from an explicit host and port or from the application configuration.
' Which core is reached decides authentication: the process account's default credentials, a
' NetworkCredential from a user name and password, or whatever the configured client supplies.
Imports System
Imports System.Net.Mail
Imports System.Collections.Generic

Namespace Network

    ''' <summary>
    ''' Functions to send emails.
    ''' </summary>
    Public NotInheritable Class Email

#Region " Constructors "

        ''' <summary>
        ''' Prevents a default instance of the Email class from being created.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region " Shared Methods "

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present). Does default send.
        ''' </summary>
        ''' <param name="ToAddress">
        ''' Addresses should be separated by a ,
        ''' </param>
        Public Overloads Shared Sub Send(ByVal ToAddress As String,
                               ByVal FromAddress As String,
                               ByVal Subject As String,
                               ByVal Body As String,
                               ByVal SmtpServerAddress As String,
                               ByVal SmtpServerPort As Integer)

            ' The checks run in a fixed order, so when several arguments are bad the first failing
            ' check decides which exception is thrown. Recipient strings are only tested for
            ' emptiness here; a malformed address surfaces later, as a FormatException from the
            ' MailAddress constructor inside GetAddresses.
            If String.IsNullOrEmpty(ToAddress) Then Throw New ArgumentNullException("ToAddress", "ToAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            ' Negative ports are rejected before any address parsing happens; any other value is
            ' passed on unchanged to the core and then to the SmtpClient constructor.
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")


            Dim ToAddresses As MailAddressCollection = GetAddresses(ToAddress)

            ' Cc, Bcc and attachments are passed as Nothing and the body is always marked as HTML.
            ' With ten arguments this call resolves to the core that connects to the given host
            ' and port using default credentials.
            Send(ToAddresses, Nothing, Nothing, New MailAddress(FromAddress), Subject, Body, Nothing, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present) using the specified credential.
        ''' </summary>
        ''' <remarks>Overload was added to restrict the to and from addresses to a single address</remarks>
        Public Overloads Shared Sub Send(ByVal ToAddress As String,
                                         ByVal FromAddress As String,
                                         ByVal Subject As String,
                                         ByVal Body As String,
                                         ByVal SmtpServerAddress As String,
                                         ByVal SmtpServerPort As Integer,
                                         ByVal SmtpUserName As String,
                                         ByVal SmtpPassword As String)

            ' These are the same checks as the overload above, plus a non-empty user name and
            ' password. Both are needed because the twelve-argument core always builds a
            ' NetworkCredential from them.
            If String.IsNullOrEmpty(ToAddress) Then Throw New ArgumentNullException("ToAddress", "ToAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")
            If String.IsNullOrEmpty(SmtpUserName) Then Throw New ArgumentNullException("SmtpUserName", "SmtpUserName cannot be Nothing or empty.")
            If String.IsNullOrEmpty(SmtpPassword) Then Throw New ArgumentNullException("SmtpPassword", "SmtpPassword cannot be Nothing or empty.")

            Dim ToAddresses As MailAddressCollection = GetAddresses(ToAddress)

            ' Twelve arguments select the core that sets explicit credentials instead of default
            ' ones. Recipients still go through the comma-splitting GetAddresses, so ToAddress may
            ' hold several comma-separated addresses.
            Send(ToAddresses, Nothing, Nothing, New MailAddress(FromAddress), Subject, Body, Nothing, True, SmtpServerAddress, SmtpServerPort, SmtpUserName, SmtpPassword)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present), with attachment. Does default send.
        ''' </summary>
        ''' <param name="ToAddress">
        ''' Addresses should be separated by a ,
        ''' </param>
        Public Overloads Shared Sub SendWithAttachment(ByVal ToAddress As String,
                               ByVal FromAddress As String,
                               ByVal Subject As String,
                               ByVal Body As String,
                               ByVal AttachmentPath As String,
                               ByVal SmtpServerAddress As String,
                               ByVal SmtpServerPort As Integer)

            If String.IsNullOrEmpty(ToAddress) Then Throw New ArgumentNullException("ToAddress", "ToAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            ' The attachment path is checked before the server arguments, so a missing or empty
            ' path is reported even when the server settings are also invalid.
            If String.IsNullOrEmpty(AttachmentPath) Then Throw New ArgumentNullException("AttachmentPath", "AttachmentPath cannot be Nothing or empty.")
            If Not IO.File.Exists(AttachmentPath) Then Throw New IO.FileNotFoundException("Attachment file not found: " & AttachmentPath, AttachmentPath)
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")


            Dim ToAddresses As MailAddressCollection = GetAddresses(ToAddress)

            ' The core accepts any IEnumerable(Of Attachment), so a one-element array is enough to
            ' carry the single file that passed the existence check above.
            Dim Attachments() As Attachment = {New Attachment(AttachmentPath)}

            Send(ToAddresses, Nothing, Nothing, New MailAddress(FromAddress), Subject, Body, Attachments, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present). Does default send.
        ''' </summary>
        Public Overloads Shared Sub Send(ByVal ToAddresses As IEnumerable(Of String),
                               ByVal FromAddress As String,
                               ByVal Subject As String,
                               ByVal Body As String,
                               ByVal SmtpServerAddress As String,
                               ByVal SmtpServerPort As Integer)

            ' The null test has to come before the List constructor, which would otherwise throw
            ' its own ArgumentNullException with a different parameter name and message.
            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be Nothing.")

            ' The sequence is copied into a list only so it can be counted. The later call to
            ' GetAddresses enumerates ToAddresses itself again, not this list.
            Dim ToList As New List(Of String)(ToAddresses)
            ' Nothing converts to 0 when compared with an Integer, so this is an emptiness test.
            ' An empty sequence is rejected here, while a sequence that holds only empty strings
            ' passes and fails later in the MailAddress constructor.
            If ToList.Count = Nothing Then Throw New ArgumentException("ToAddresses cannot be empty.", "ToAddresses")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            ' This GetAddresses overload builds one MailAddress per element without splitting, so
            ' each element must hold exactly one address.
            Send(GetAddresses(ToAddresses), Nothing, Nothing, New MailAddress(FromAddress), Subject, Body, Nothing, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present), with attachment. Does default send.
        ''' </summary>
        Public Overloads Shared Sub SendWithAttachment(ByVal ToAddresses As IEnumerable(Of String),
                               ByVal FromAddress As String,
                               ByVal Subject As String,
                               ByVal Body As String,
                               ByVal AttachmentPath As String,
                               ByVal SmtpServerAddress As String,
                               ByVal SmtpServerPort As Integer)

            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be Nothing.")

            ' As in the other list overloads, the copy serves only the count test that follows,
            ' where Nothing stands for zero.
            Dim ToList As New List(Of String)(ToAddresses)
            If ToList.Count = Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be empty.")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(AttachmentPath) Then Throw New ArgumentNullException("AttachmentPath", "AttachmentPath cannot be Nothing or empty.")
            ' Existence is checked before the server arguments, so a missing file is reported
            ' first, and the Attachment constructor below only receives a path that existed at the
            ' time of this check.
            If Not IO.File.Exists(AttachmentPath) Then Throw New IO.FileNotFoundException("Attachment file not found: " & AttachmentPath, AttachmentPath)
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            Dim Attachments() As Attachment = {New Attachment(AttachmentPath)}

            ' Both the To collection and the one-element attachment array go to the ten-argument
            ' core, which sends with default credentials.
            Send(GetAddresses(ToAddresses), Nothing, Nothing, New MailAddress(FromAddress), Subject, Body, Attachments, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present) using custom SMTP server. Does default send.
        ''' </summary>
        ''' <param name="ToAddress">
        ''' Addresses should be separated by a ,
        ''' </param>
        ''' <param name="CcAddress">
        ''' Addresses should be separated by a ,
        ''' </param>
        Public Overloads Shared Sub Send(ByVal ToAddress As String,
                                       ByVal CcAddress As String,
                                       ByVal FromAddress As String,
                                       ByVal Subject As String,
                                       ByVal Body As String,
                                       ByVal SmtpServerAddress As String,
                                       ByVal SmtpServerPort As Integer)

            If String.IsNullOrEmpty(ToAddress) Then Throw New ArgumentNullException("ToAddress", "ToAddress cannot be Nothing or empty.")
            ' Unlike an optional field, an empty Cc string is rejected here rather than treated as
            ' having no copy recipients. Callers with no Cc must therefore use an overload without
            ' a CcAddress parameter.
            If String.IsNullOrEmpty(CcAddress) Then Throw New ArgumentNullException("CcAddress", "CcAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            Dim ToAddresses As MailAddressCollection = GetAddresses(ToAddress)
            Dim CcAddresses As MailAddressCollection = GetAddresses(CcAddress)

            ' The CC collection fills the second slot of the core, while Bcc stays Nothing.
            Send(ToAddresses, CcAddresses, Nothing, New MailAddress(FromAddress), Subject, Body, Nothing, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present), with attachment, using custom SMTP server.  Does default send.
        ''' </summary>
        ''' <param name="ToAddress">
        ''' Addresses should be separated by a ,
        ''' </param>
        ''' <param name="CcAddress">
        ''' Addresses should be separated by a ,
        ''' </param>
        Public Overloads Shared Sub SendWithAttachment(ByVal ToAddress As String,
                                       ByVal CcAddress As String,
                                       ByVal FromAddress As String,
                                       ByVal Subject As String,
                                       ByVal Body As String,
                                       ByVal AttachmentPath As String,
                                       ByVal SmtpServerAddress As String,
                                       ByVal SmtpServerPort As Integer)

            If String.IsNullOrEmpty(ToAddress) Then Throw New ArgumentNullException("ToAddress", "ToAddress cannot be Nothing or empty.")
            ' Cc is required to be non-empty here just as in the overload without an attachment.
            If String.IsNullOrEmpty(CcAddress) Then Throw New ArgumentNullException("CcAddress", "CcAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(AttachmentPath) Then Throw New ArgumentNullException("AttachmentPath", "AttachmentPath cannot be Nothing or empty.")
            ' The file check runs before the server checks, so with both a bad path and a bad
            ' server, the FileNotFoundException is what the caller sees.
            If Not IO.File.Exists(AttachmentPath) Then Throw New IO.FileNotFoundException("Attachment file not found: " & AttachmentPath, AttachmentPath)
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentException("SmtpServerAddress cannot be Nothing or empty.", "SmtpServerAddress")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            Dim ToAddresses As MailAddressCollection = GetAddresses(ToAddress)
            Dim CcAddresses As MailAddressCollection = GetAddresses(CcAddress)
            ' The attachment is created only after every check has passed, so a validation failure
            ' in this overload never opens the file.
            Dim Attachments() As Attachment = {New Attachment(AttachmentPath)}

            Send(ToAddresses, CcAddresses, Nothing, New MailAddress(FromAddress), Subject, Body, Attachments, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present) using custom SMTP server. Does default send.
        ''' </summary>
        Public Overloads Shared Sub Send(ByVal ToAddresses As IEnumerable(Of String),
                               ByVal CcAddresses As IEnumerable(Of String),
                               ByVal FromAddress As String,
                               ByVal Subject As String,
                               ByVal Body As String,
                               ByVal SmtpServerAddress As String,
                               ByVal SmtpServerPort As Integer)

            ' Each sequence is checked for Nothing before it is copied, since the List constructor
            ' cannot take Nothing. Both To and Cc must contain at least one entry.
            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be Nothing.")
            Dim ToList As New List(Of String)(ToAddresses)
            If ToList.Count = Nothing Then Throw New ArgumentException("ToAddresses cannot be empty.", "ToAddresses")

            If CcAddresses Is Nothing Then Throw New ArgumentNullException("CcAddresses", "CcAddresses cannot be Nothing.")
            Dim CcList As New List(Of String)(CcAddresses)
            If CcList.Count = Nothing Then Throw New ArgumentException("CcAddresses cannot be empty.", "CcAddresses")

            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            ' Both sequences are enumerated a second time by GetAddresses, so they must yield the
            ' same items on each pass for the checks above to describe what is actually sent.
            Send(GetAddresses(ToAddresses), GetAddresses(CcAddresses), Nothing, New MailAddress(FromAddress), Subject, Body, Nothing, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present), with attachment using custom SMTP server.  Does default send.
        ''' </summary>
        Public Overloads Shared Sub SendWithAttachment(ByVal ToAddresses As IEnumerable(Of String),
                               ByVal CcAddresses As IEnumerable(Of String),
                               ByVal FromAddress As String,
                               ByVal Subject As String,
                               ByVal Body As String,
                               ByVal AttachmentPath As String,
                               ByVal SmtpServerAddress As String,
                               ByVal SmtpServerPort As Integer)

            ' To and Cc follow the same rules as the overload above: not Nothing and not empty,
            ' checked before the sender, file and server arguments.
            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be Nothing.")
            Dim ToList As New List(Of String)(ToAddresses)
            If ToList.Count = Nothing Then Throw New ArgumentException("ToAddresses cannot be empty.", "ToAddresses")

            If CcAddresses Is Nothing Then Throw New ArgumentNullException("CcAddresses", "CcAddresses cannot be Nothing.")
            Dim CcList As New List(Of String)(CcAddresses)
            If CcList.Count = Nothing Then Throw New ArgumentException("CcAddresses cannot be empty.", "CcAddresses")

            If String.IsNullOrEmpty(FromAddress) Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing or empty.")
            If String.IsNullOrEmpty(AttachmentPath) Then Throw New ArgumentNullException("AttachmentPath", "AttachmentPath cannot be Nothing or empty.")
            ' The attachment must exist on disk at this point; the Attachment is created only
            ' after all remaining checks pass.
            If Not IO.File.Exists(AttachmentPath) Then Throw New IO.FileNotFoundException("Attachment file not found: " & AttachmentPath, AttachmentPath)
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentException("SmtpServerAddress cannot be Nothing or empty.", "SmtpServerAddress")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            Dim Attachments() As Attachment = {New Attachment(AttachmentPath)}

            ' Both string sequences are converted element by element, then passed with the single
            ' attachment to the ten-argument core.
            Send(GetAddresses(ToAddresses), GetAddresses(CcAddresses), Nothing, New MailAddress(FromAddress), Subject, Body, Attachments, True, SmtpServerAddress, SmtpServerPort)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present). Does default send.
        ''' </summary>
        Public Overloads Shared Sub Send(ByVal ToAddresses As IEnumerable(Of MailAddress), ByVal CcAddresses As IEnumerable(Of MailAddress), ByVal BccAddresses As IEnumerable(Of MailAddress), ByVal FromAddress As MailAddress, ByVal Subject As String, ByVal Body As String, ByVal Attachments As IEnumerable(Of Attachment), ByVal IsHtmlBody As Boolean, ByVal SmtpServerAddress As String, ByVal SmtpServerPort As Integer)

            ' Only To and From are required. Cc, Bcc and Attachments may be Nothing, as the
            ' wrappers often pass them, and reach Collections.Combine without a check.
            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be Nothing.")
            If FromAddress Is Nothing Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing.")

            ' The count test rejects an empty To sequence before any message or network connection
            ' is created.
            Dim ToList As New List(Of MailAddress)(ToAddresses)
            If ToList.Count = Nothing Then Throw New ArgumentException("ToAddresses cannot be empty.", "ToAddresses")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            ' Disposing the MailMessage at the end of this block also disposes the attachments
            ' held in its Attachments collection, which releases the files opened by the
            ' SendWithAttachment wrappers.
            Using Message As New MailMessage
            With Message
                ' MailMessage exposes To, CC, Bcc and Attachments as read-only collection
                ' properties. The caller's items therefore have to be added into them rather than
                ' assigned.
                Collections.Combine(ToAddresses, .To)
                Collections.Combine(CcAddresses, .CC)
                Collections.Combine(BccAddresses, .Bcc)
                .From = FromAddress
                .Subject = Subject
                .Body = Body
                ' IsHtmlBody decides whether Body is sent as HTML or as plain text; every wrapper
                ' in this class passes True.
                .IsBodyHtml = IsHtmlBody
                Collections.Combine(Attachments, .Attachments)
            End With
            ' The explicit host and port take the place of any SMTP host and port in the
            ' application configuration. Disposing the client after Send closes its connection to
            ' the server.
            Using Client As New SmtpClient(SmtpServerAddress, SmtpServerPort)
                With Client
                    ' Default credentials are those of the account the process runs under, rather
                    ' than a user name and password.
                    .UseDefaultCredentials = True
                    ' Send blocks until the server has taken the message, and throws
                    ' SmtpException, or a type derived from it, when delivery to the server fails.
                    .Send(Message)
                End With
            End Using
            End Using

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present). Does default send.
        ''' </summary>
        Public Overloads Shared Sub Send(ByVal ToAddresses As IEnumerable(Of MailAddress), ByVal CcAddresses As IEnumerable(Of MailAddress), ByVal BccAddresses As IEnumerable(Of MailAddress), ByVal FromAddress As MailAddress, ByVal Subject As String, ByVal Body As String, ByVal Attachments As IEnumerable(Of Attachment), ByVal IsHtmlBody As Boolean)

            ' This core has no server arguments to check, because the client below takes its host
            ' and port from the application configuration.
            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be Nothing.")
            If FromAddress Is Nothing Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be Nothing.")

            Dim ToList As New List(Of MailAddress)(ToAddresses)
            ' As in the other cores, Nothing compares as zero here, so an empty To sequence is
            ' rejected.
            If ToList.Count = Nothing Then Throw New ArgumentException("ToAddresses cannot be empty.", "ToAddresses")

            Using Message As New MailMessage
            With Message
                Collections.Combine(ToAddresses, .To)
                Collections.Combine(CcAddresses, .CC)
                Collections.Combine(BccAddresses, .Bcc)
                .From = FromAddress
                .Subject = Subject
                .Body = Body
                .IsBodyHtml = IsHtmlBody
                Collections.Combine(Attachments, .Attachments)
            End With
            ' A parameterless SmtpClient reads its host, port and credentials from the
            ' mailSettings section of the application configuration file.
            With New SmtpClient
                .Send(Message)
            End With
            End Using

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present). Does default send.
        ''' </summary>
        ''' <remarks>A new overload was added to send to a specified server and port</remarks>
        Public Overloads Shared Sub Send(ByVal ToAddresses As IEnumerable(Of MailAddress),
                                         ByVal CcAddresses As IEnumerable(Of MailAddress),
                                         ByVal BccAddresses As IEnumerable(Of MailAddress),
                                         ByVal FromAddress As MailAddress,
                                         ByVal Subject As String,
                                         ByVal Body As String,
                                         ByVal Attachments As IEnumerable(Of Attachment),
                                         ByVal IsHtmlBody As Boolean,
                                         ByVal SmtpServerAddress As String,
                                         ByVal SmtpServerPort As Integer,
                                         ByVal SmtpUserName As String,
                                         ByVal SmtpPassword As String)

            ' The checks match the ten-argument core. SmtpUserName and SmtpPassword are not tested
            ' here, only in the string wrapper, so a direct caller's values go into the
            ' NetworkCredential as given.
            If ToAddresses Is Nothing Then Throw New ArgumentNullException("ToAddresses", "ToAddresses cannot be empty or nothing.")
            If FromAddress Is Nothing Then Throw New ArgumentNullException("FromAddress", "FromAddress cannot be empty or nothing.")

            Dim ToList As New List(Of MailAddress)(ToAddresses)
            If ToList.Count = Nothing Then Throw New ArgumentException("ToAddresses cannot be empty.", "ToAddresses")
            If String.IsNullOrEmpty(SmtpServerAddress) Then Throw New ArgumentNullException("SmtpServerAddress", "SmtpServerAddress cannot be Nothing or empty.")
            If SmtpServerPort < 0 Then Throw New ArgumentOutOfRangeException("SmtpServerPort", "SmtpServerPort cannot be less than or equal to 0.")

            Using Message As New MailMessage
            With Message
                Collections.Combine(ToAddresses, .To)
                Collections.Combine(CcAddresses, .CC)
                Collections.Combine(BccAddresses, .Bcc)
                .From = FromAddress
                .Subject = Subject
                .Body = Body
                .IsBodyHtml = IsHtmlBody
                Collections.Combine(Attachments, .Attachments)
            End With
            Using Client As New SmtpClient(SmtpServerAddress, SmtpServerPort)
                With Client
                    ' Setting Credentials leaves UseDefaultCredentials at its default of False, so
                    ' the server is offered this user name and password instead of the process
                    ' account.
                    .Credentials = New Net.NetworkCredential(SmtpUserName, SmtpPassword)
                    .Send(Message)
                End With
            End Using
            End Using

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present).
        ''' </summary>
        ''' <remarks>
        ''' Addresses should be separated by a ,
        ''' </remarks>
        Public Overloads Shared Sub Send(ByVal ToAddress As String, ByVal FromAddress As String, ByVal Subject As String, ByVal Content As String)

            ' MailMessage's string constructor parses ToAddress itself, accepting comma-separated
            ' addresses, and throws when the sender or recipient string is Nothing or empty. That
            ' is why this overload makes no checks of its own.
            Dim NewMail As New MailMessage(FromAddress, ToAddress, Subject, Content)
            NewMail.IsBodyHtml = True

            ' With no host given, the client uses the host and port from the application
            ' configuration; if none is configured, Send throws InvalidOperationException.
            Dim Smtp As New SmtpClient

            Smtp.Send(NewMail)

        End Sub

        ''' <summary>
        ''' Sends an Email message to a given recipient (if present).
        ''' </summary>
        ''' <remarks>
        ''' Addresses should be separated by a ,
        ''' </remarks>
        Public Overloads Shared Sub Send(ByVal ToAddress As String, ByVal FromAddress As String, ByVal Subject As String, ByVal Content As String, ByVal IsHtmlBody As Boolean)

            Dim NewMail As New MailMessage(FromAddress, ToAddress, Subject, Content)
            ' This overload matches the one above except that the caller chooses between plain
            ' text and HTML.
            NewMail.IsBodyHtml = IsHtmlBody

            Dim Smtp As New SmtpClient

            Smtp.Send(NewMail)

        End Sub

        ''' <summary>
        ''' Sends an Email message with an attachment to a given recipient (if present).
        ''' </summary>
        ''' <remarks>
        ''' Addresses should be separated by a ,
        ''' </remarks>
        Public Overloads Shared Sub SendWithAttachment(ByVal ToAddress As String, ByVal FromAddress As String, ByVal Subject As String, ByVal Content As String, ByVal AttachmentPath As String)

            ' The existence check gives a FileNotFoundException naming the path before any message
            ' or client is created.
            If Not IO.File.Exists(AttachmentPath) Then
                Throw New IO.FileNotFoundException("Attachment does not exist.", AttachmentPath)
            End If

            ' Disposing NewMail at the end of this block also disposes FileAttachment, which
            ' releases the file opened below.
            Using NewMail As New MailMessage(FromAddress, ToAddress, Subject, Content)
            NewMail.IsBodyHtml = True

            Dim FileAttachment As New Attachment(AttachmentPath)

            NewMail.Attachments.Add(FileAttachment)

            ' As in the other overloads without a server argument, the client takes its settings
            ' from the application configuration; here it is disposed once Send returns.
            Using Smtp As New SmtpClient

                Smtp.Send(NewMail)

            End Using
            End Using

        End Sub

#End Region

#Region " Shared Helper Functions "

        ''' <summary>
        ''' Creates a MailAddressCollection object from a string of comma delimited email addresses.
        ''' </summary>
        Private Shared Function GetAddresses(ByVal Address As String) As MailAddressCollection

            Dim Addresses As New MailAddressCollection

            ' CType turns the one-character string into the Char ',' that this Split overload
            ' takes.
            For Each item As String In Address.Split(CType(",", Char))
                Addresses.Add(New MailAddress(item))
            Next

            Return Addresses

        End Function

        ''' <summary>
        ''' Creates a MailAddressCollection object from a list of email addresses.
        ''' </summary>
        Private Shared Function GetAddresses(ByVal Addresses As IEnumerable(Of String)) As MailAddressCollection

            ' Each element becomes one MailAddress as given, without splitting, so an element
            ' holding two comma-separated addresses is not split into two recipients. A Nothing
            ' element makes the MailAddress constructor throw.
            Dim MailAddresses As New MailAddressCollection

            For Each item As String In Addresses
                MailAddresses.Add(New MailAddress(item))
            Next

            Return MailAddresses

        End Function

#End Region

    End Class

End Namespace
