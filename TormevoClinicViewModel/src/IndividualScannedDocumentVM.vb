' Wraps an IndividualScannedDocument for display. Its ScannedDocument goes to the
' ScannedDocumentVM base, and its document type is exposed two ways: as the ScannedDocumentType
' value, which IndividualScannedDocuments branches on, and as that type's StringValue text.
Imports Tormevo.Model
Imports Tormevo.Framework


Public Class IndividualScannedDocumentVM
    Inherits ScannedDocumentVM

    Private m_IndividualScannedDocument As IndividualScannedDocument
    Public Sub New(ByVal IndividualScannedDocument As IndividualScannedDocument)
        MyBase.New(IndividualScannedDocument.ScannedDocument)
        m_IndividualScannedDocument = IndividualScannedDocument
    End Sub

    Public ReadOnly Property DocumentTypeDisplay As String
        Get
            Return m_IndividualScannedDocument.DocumentType.StringValue
        End Get
    End Property

    Public ReadOnly Property DocumentType As ScannedDocumentType
        Get
            Return m_IndividualScannedDocument.DocumentType
        End Get
    End Property

End Class
