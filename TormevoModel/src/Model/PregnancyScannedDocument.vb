Namespace Tormevo.Model
    ''' <summary>
    ''' Pregnancy Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class PregnancyScannedDocument
        Inherits ModelBase

        Public Property DateTimeScanned As Date
        Public Property FileType As String
        Public Property LocalFilePath As String
        Public Property ScannedBy As String
        Public Property ScannedDocumentID As Integer
        Public Property Title As String
    End Class
End Namespace
