' Adapts a Model.ScannedDocument to the ITormevoFile interface by forwarding each member to the
' wrapped document. The constructor accepts Nothing, so every forwarded member checks for a
' missing document: getters then return empty defaults and setters do nothing. PDFFilePath is the
' one member stored on the wrapper itself rather than on the document.
Imports Tormevo.Model
Public Class ScannedDocumentVM
    Implements ITormevoFile

#Region "Members"
    ''' <summary>
    ''' Set only by the constructor, and it may be Nothing.
    ''' </summary>
    Private m_ScannedDocument As Model.ScannedDocument
    Public ReadOnly Property ScannedDocumentObj() As Model.ScannedDocument
        Get
            Return m_ScannedDocument
        End Get
    End Property
#End Region

#Region "ITormevoFile Implementation"
    Public ReadOnly Property ID As Integer Implements ITormevoFile.ID
        Get
            Return If(m_ScannedDocument Is Nothing, 0, m_ScannedDocument.ID)
        End Get
    End Property
    Public ReadOnly Property CanBeDeleted As Boolean Implements ITormevoFile.CanBeDeleted
        Get
            ' True only when a document is present and its ID is still 0; a missing document
            ' reports False, even though ID reports 0 for it.
            Return If(m_ScannedDocument Is Nothing, False, m_ScannedDocument.ID = 0)
        End Get
    End Property

    Public Property DocumentKey() As Integer? Implements ITormevoFile.DocumentKey
        Get
            ' Yields Nothing both when there is no document and when the document itself has no
            ' key.
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.DocumentKey)
        End Get
        Set(ByVal value As Integer?)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.DocumentKey = value
            End If
        End Set
    End Property

    Public Property Title As String Implements ITormevoFile.Title
        Get
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.Title)
        End Get
        Set(ByVal value As String)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.Title = value
            End If

        End Set
    End Property

    Public Property DateTimeScanned As DateTime Implements ITormevoFile.DateTimeScanned
        Get
            ' A missing document reads as Date.MinValue, because DateTime is a value type and
            ' cannot be Nothing.
            Return If(m_ScannedDocument Is Nothing, Date.MinValue, m_ScannedDocument.DateTimeScanned)
        End Get
        Set(ByVal value As DateTime)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.DateTimeScanned = value
            End If
        End Set
    End Property

    Public Property ScannedBy As String Implements ITormevoFile.ScannedBy
        Get
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.ScannedBy)
        End Get
        Set(ByVal value As String)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.ScannedBy = value
            End If
        End Set
    End Property

    Public Property Comment As String Implements ITormevoFile.Comment
        Get
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.Comment)
        End Get
        Set(ByVal value As String)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.Comment = value
            End If
        End Set
    End Property

    Public Property ServerFilePath As String Implements ITormevoFile.ServerFilePath
        Get
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.ServerFilePath)
        End Get
        Set(ByVal value As String)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.ServerFilePath = value
            End If
        End Set
    End Property

    Public Property LocalFilePath As String Implements ITormevoFile.LocalFilePath
        Get
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.LocalFilePath)
        End Get
        Set(ByVal value As String)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.LocalFilePath = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Auto-implemented, so the value lives only on this wrapper, starts as Nothing and is neither
    ''' read from nor written to the document.
    ''' </summary>
    Public Property PDFFilePath As String Implements ITormevoFile.PDFFilePath

    Public Property FileType As TormevoFileType Implements ITormevoFile.FileType
        Get
            ' With no document, Nothing here converts to the default value of TormevoFileType.
            Return If(m_ScannedDocument Is Nothing, Nothing, m_ScannedDocument.FileType)
        End Get
        Set(ByVal value As TormevoFileType)
            If m_ScannedDocument IsNot Nothing Then
                m_ScannedDocument.FileType = value
            End If
        End Set
    End Property


#End Region

#Region "Constructors"


    ''' <summary>
    ''' Keeps the given reference, so writes through the setters land on the caller's document
    ''' object.
    ''' </summary>
    Public Sub New(scannedDocumentObj As Model.ScannedDocument)
        m_ScannedDocument = scannedDocumentObj
    End Sub


#End Region

End Class
