Namespace Tormevo.Model
    ''' <summary>
    ''' Medical Documentation Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class MedicalDocumentationScannedDocument
    End Class
End Namespace
