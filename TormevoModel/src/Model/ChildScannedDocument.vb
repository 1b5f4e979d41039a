Namespace Tormevo.Model

    ''' <summary>
    ''' Child scanned document record, as the view models read it.
    ''' </summary>
    Public Class ChildScannedDocument
        Inherits ScannedDocument

        Public Property ScannedDocumentID As Integer

    End Class

End Namespace
