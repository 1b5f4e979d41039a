Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class IndividualScannedDocument
        Public Property DocumentType As String
        Public Property ScannedDocument As ScannedDocument
    End Class
End Namespace
