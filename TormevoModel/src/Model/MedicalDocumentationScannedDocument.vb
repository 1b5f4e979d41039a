Namespace Tormevo.Model
    ''' <summary>
    ''' Medical Documentation Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class MedicalDocumentationScannedDocument
        Inherits ScannedDocument

        Public Property ScannedDocumentID As Integer
    End Class
End Namespace
