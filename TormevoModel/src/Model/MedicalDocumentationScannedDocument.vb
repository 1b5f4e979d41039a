Namespace Tormevo.Model
    ''' <summary>
    ''' Medical Documentation Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class MedicalDocumentationScannedDocument
        Public Property Title As String

        Public Property LocalFilePath As String

        Public Property FileType As Object

        Public Property DateTimeScanned As Date

        Public Property ScannedBy As Object

        Public Property ScannedDocumentID As Integer
    End Class
End Namespace
