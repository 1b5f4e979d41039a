Imports System.IO
Imports System.Net.Mail
Imports System.Net.Mime

Namespace Network
''' <summary>
''' Keeps an attachment's content as bytes, with its name, content id, transfer encoding and
''' content type, so that SerializeableMailMessage can rebuild it.
''' </summary>
<Serializable()>
Public Class SerializeableAttachment
    Private ContentId As String
    Private Name As String
    Private TransferEncoding As TransferEncoding
    Private ContentType As SerializeableContentType
    Private Content As Byte()

    ''' <summary>
    ''' Reads the whole content stream; a seekable stream is read from its start and left there.
    ''' </summary>
    Friend Shared Function GetSerializeableAttachment(a As Attachment) As SerializeableAttachment
        If a Is Nothing Then
            Return Nothing
        End If

        Dim sa As SerializeableAttachment = New SerializeableAttachment()
        sa.ContentId = a.ContentId
        sa.Name = a.Name
        sa.TransferEncoding = a.TransferEncoding
        sa.ContentType = SerializeableContentType.GetSerializeableContentType(a.ContentType)

        If a.ContentStream.CanSeek Then a.ContentStream.Position = 0
        Using ms As New MemoryStream()
            a.ContentStream.CopyTo(ms)
            sa.Content = ms.ToArray()
        End Using
        If a.ContentStream.CanSeek Then a.ContentStream.Position = 0

        Return sa
    End Function

    Public Function GetAttachment() As Attachment
        Dim a As Attachment = New Attachment(New MemoryStream(Me.Content), Me.ContentType.GetContentType())
        If Me.ContentId IsNot Nothing Then a.ContentId = Me.ContentId
        a.Name = Me.Name
        a.TransferEncoding = Me.TransferEncoding
        Return a
    End Function
End Class
End Namespace
