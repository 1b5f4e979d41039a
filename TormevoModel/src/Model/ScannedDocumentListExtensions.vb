Imports System.Runtime.CompilerServices

Namespace Tormevo.Model

    ''' <summary>Merging documents picked elsewhere (contact scanned documents) into a contact's scanned documents.</summary>
    Public Module ScannedDocumentListExtensions

        ''' <summary>
        ''' Adds each contact document to the list as a scanned document (its ScannedDocumentID as ID),
        ''' leaving out those the list already holds: the same stored ID, or the same local file.
        ''' </summary>
        <Extension()>
        Public Sub MergeRange(Documents As List(Of ScannedDocument), ContactDocuments As IEnumerable(Of ContactScannedDocument))
            For Each contactDocument In ContactDocuments
                Dim held = Documents.Any(Function(d) (contactDocument.ScannedDocumentID > 0 AndAlso d.ID = contactDocument.ScannedDocumentID) OrElse
                                             (Not String.IsNullOrEmpty(contactDocument.LocalFilePath) AndAlso String.Equals(d.LocalFilePath, contactDocument.LocalFilePath, StringComparison.OrdinalIgnoreCase)))
                If Not held Then Documents.Add(contactDocument.ToScannedDocument())
            Next
        End Sub

        ''' <summary>The contact document as a scanned document; a scan time or file type that can't be read stays unset.</summary>
        <Extension()>
        Public Function ToScannedDocument(ContactDocument As ContactScannedDocument) As ScannedDocument
            Dim scanned As Date
            Dim fileType As TormevoFileType
            Dim document As New ScannedDocument With {.ID = ContactDocument.ScannedDocumentID, .Title = ContactDocument.Title, .LocalFilePath = ContactDocument.LocalFilePath, .ScannedBy = ContactDocument.ScannedBy}
            If Date.TryParse(ContactDocument.DateTimeScanned, scanned) Then document.DateTimeScanned = scanned
            If [Enum].TryParse(ContactDocument.FileType, True, fileType) Then document.FileType = fileType
            Return document
        End Function

    End Module

End Namespace
