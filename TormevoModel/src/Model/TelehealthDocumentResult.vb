Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Document Result record, as the view models read it.
    ''' </summary>
    Public Class TelehealthDocumentResult
        Inherits ModelBase

        Public Property FilePath As String
        Public Property TelehealthDocumentTypeName As String
        Public Property FileExt As String
        Public Property TelehealthDocumentID As Integer
        Public Property FamilyID As Integer?
        Public Property IndividualID As Integer?
        Public Property TelehealthDataTypeID As Integer
        Public Property Content As Byte()
        ''' <summary>Ticked in the portal document list for import.</summary>
        Public Property IsChecked As Boolean

        ''' <summary>The portal document as a family communication document, to keep with the family's documents.</summary>
        Public Function ToTelehealthCommDocument() As TelehealthCommDocument
            Return New TelehealthCommDocument With {.DocumentName = TelehealthDocumentTypeName, .Description = TelehealthDocumentTypeName,
                .FamilyID = FamilyID.GetValueOrDefault(), .FromClient = True}
        End Function
    End Class
End Namespace
