' Provides serializable copies of the System.Net.Mail message, address and content-type objects,
' so a mail message can go through serialization and be turned back into a MailMessage. Each
' wrapper has a shared method or constructor that copies from the framework type, and an instance
' method that rebuilds it. Shared factory methods map a null input to Nothing.
' SerializeableMailMessage composes the address and attachment wrappers.
Imports System
Imports System.Net.Mail
Imports System.Net.Mime


Namespace Network
<Serializable()>
Public Class SerializeableMailAddress
    Public User As String
    Public Host As String
    Public Address As String
    Public DisplayName As String

    ''' <summary>
    ''' Returning Nothing for a null address lets an absent sender survive the round trip.
    ''' </summary>
    Friend Shared Function GetSerializeableMailAddress(ma As MailAddress) As SerializeableMailAddress
        If ma Is Nothing Then
            Return Nothing
        End If

        Dim sma As SerializeableMailAddress = New SerializeableMailAddress()
        sma.User = ma.User
        sma.Host = ma.Host
        sma.Address = ma.Address
        sma.DisplayName = ma.DisplayName

        Return sma

    End Function

    ''' <summary>
    ''' Only Address and DisplayName are used; MailAddress derives User and Host again from the
    ''' address.
    ''' </summary>
    Friend Function GetMailAddress() As MailAddress
        Return New MailAddress(Me.Address, Me.DisplayName)
    End Function
End Class

<Serializable()>
Public Class SerializeableContentType
    ' Fields
    Private Boundary As String
    Private CharSet As String
    Private MediaType As String
    Private Name As String
    Private Parameters As SerializeableCollection

    ''' <summary>
    ''' ContentType.Parameters is a StringDictionary, so the StringDictionary overload of
    ''' GetSerializeableCollection is the one chosen.
    ''' </summary>
    Friend Shared Function GetSerializeableContentType(ct As ContentType) As SerializeableContentType
        If ct Is Nothing Then
            Return Nothing
        End If

        Dim sct As SerializeableContentType = New SerializeableContentType()
        sct.Boundary = ct.Boundary
        sct.CharSet = ct.CharSet
        sct.MediaType = ct.MediaType
        sct.Name = ct.Name
        sct.Parameters = SerializeableCollection.GetSerializeableCollection(ct.Parameters)

        Return sct
    End Function


    Public Function GetContentType() As ContentType
        Dim ct As ContentType = New ContentType()
        ct.Boundary = Me.Boundary
        ct.CharSet = Me.CharSet
        ct.MediaType = Me.MediaType
        ct.Name = Me.Name
        ' Setting Boundary, CharSet and Name above can already place those keys in ct.Parameters,
        ' so the StringDictionary overload overwrites existing keys instead of adding duplicates.
        Me.Parameters.SetColletion(ct.Parameters)

        Return ct
    End Function
End Class

<Serializable()>
Class SerializeableCollection
    ''' <summary>
    ''' Plain dictionary used as the serializable store for both NameValueCollection and
    ''' StringDictionary contents; Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Private Collection As Dictionary(Of String, String)

    Friend Sub New()
        Me.Collection = New Dictionary(Of String, String)()
    End Sub

    Friend Shared Function GetSerializeableCollection(col As Specialized.NameValueCollection) As SerializeableCollection
        If col Is Nothing Then
            Return Nothing
        End If

        Dim ncol As SerializeableCollection = New SerializeableCollection()

        ' A NameValueCollection key with several values reads back as one comma-joined string,
        ' e.g. values 1 and 2 under key a are stored as "1,2".
        For Each s As String In col.Keys
            ncol.Collection.Add(s, col(s))
        Next

        Return ncol
    End Function

    Friend Shared Function GetSerializeableCollection(col As Specialized.StringDictionary) As SerializeableCollection
        If col Is Nothing Then
            Return Nothing
        End If

        Dim ncol As SerializeableCollection = New SerializeableCollection()

        ' StringDictionary keeps its keys in lowercase, so the copied keys are lowercase too.
        For Each s As String In col.Keys
            ncol.Collection.Add(s, col(s))
        Next

        Return ncol
    End Function

    Friend Sub SetColletion(scol As Specialized.NameValueCollection)
        For Each s As String In Me.Collection.Keys
            ' NameValueCollection.Add appends to any existing value for the key rather than
            ' replacing it.
            scol.Add(s, Me.Collection(s))
        Next
    End Sub

    Friend Sub SetColletion(scol As Specialized.StringDictionary)
        For Each s As String In Me.Collection.Keys

            ' StringDictionary.Add throws when the key is already present, so existing keys are
            ' assigned instead.
            If scol.ContainsKey(s) Then
                scol(s) = Me.Collection(s)
            Else
                scol.Add(s, Me.Collection(s))
            End If
        Next
    End Sub
End Class

<Serializable()>
Public Class SerializeableMailMessage
    Private m_IsBodyHtml As Boolean
    Private m_Body As String
    Private m_From As SerializeableMailAddress
    Private m_ToAddress As New List(Of SerializeableMailAddress)
    Private m_Subject As String
    Private m_Attachments As New List(Of SerializeableAttachment)

    Public Property IsBodyHtml As Boolean
        Get
            Return m_IsBodyHtml
        End Get
        Set(value As Boolean)
            m_IsBodyHtml = value
        End Set
    End Property

    Public Property Body As String
        Get
            Return m_Body
        End Get
        Set(value As String)
            m_Body = value
        End Set
    End Property

    Public Property From As SerializeableMailAddress
        Get
            Return m_From
        End Get
        Set(value As SerializeableMailAddress)
            m_From = value
        End Set
    End Property

    Public Property ToAddress As List(Of SerializeableMailAddress)
        Get
            Return m_ToAddress
        End Get
        Set(value As List(Of SerializeableMailAddress))
            m_ToAddress = value
        End Set
    End Property

    Public Property Subject As String
        Get
            Return m_Subject
        End Get
        Set(value As String)
            m_Subject = value
        End Set
    End Property

    Public Property Attachments As List(Of SerializeableAttachment)

    ''' <summary>
    ''' Copies only the HTML flag, body, subject, sender, To list and attachments; CC, Bcc, headers
    ''' and other MailMessage settings are not carried over.
    ''' </summary>
    Public Sub New(mm As MailMessage)
        Me.IsBodyHtml = mm.IsBodyHtml
        Me.Body = mm.Body
        Me.Subject = mm.Subject
        Me.From = SerializeableMailAddress.GetSerializeableMailAddress(mm.From)

        Me.ToAddress = New List(Of SerializeableMailAddress)()

        ' Recipients and attachments are converted in the order the MailMessage lists them.
        For Each ma As MailAddress In mm.To
            Me.ToAddress.Add(SerializeableMailAddress.GetSerializeableMailAddress(ma))
        Next

        Me.Attachments = New List(Of SerializeableAttachment)()

        For Each a As Attachment In mm.Attachments
            Me.Attachments.Add(SerializeableAttachment.GetSerializeableAttachment(a))
        Next
    End Sub

    Public Function GetMailMessage() As MailMessage
        Dim mm As MailMessage = New MailMessage()
        mm.IsBodyHtml = Me.IsBodyHtml
        mm.Body = Me.Body
        mm.Subject = Me.Subject

        ' When the serialized copy had no sender, mm.From is left unset.
        If Me.From IsNot Nothing Then
            mm.From = Me.From.GetMailAddress()
        End If

        ' Each recipient is rebuilt through the MailAddress constructor, which throws a
        ' FormatException for an address it cannot parse.
        For Each sma As SerializeableMailAddress In Me.ToAddress
            mm.[To].Add(sma.GetMailAddress())
        Next

        For Each sa As SerializeableAttachment In Me.Attachments
            mm.Attachments.Add(sa.GetAttachment())
        Next

        Return mm
    End Function
End Class
End Namespace
