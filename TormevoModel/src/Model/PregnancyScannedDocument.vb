Namespace Tormevo.Model
    ''' <summary>
    ''' Pregnancy Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class PregnancyScannedDocument
        Inherits ScannedDocument

        Public Property ScannedDocumentID As Integer
    End Class
End Namespace
