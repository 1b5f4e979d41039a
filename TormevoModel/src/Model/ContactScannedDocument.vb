Namespace Tormevo.Model

    ''' <summary>
    ''' Contact scanned document record, as the view models read it.
    ''' </summary>
    Public Class ContactScannedDocument
        Inherits ScannedDocument

        Public Property ScannedDocumentID As Integer

    End Class

End Namespace
