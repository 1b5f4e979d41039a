Namespace Tormevo.Model

    ''' <summary>
    ''' Child scanned document record, as the view models read it.
    ''' </summary>
    Public Class ChildScannedDocument
        Inherits ModelBase

        Public Property DateTimeScanned As String
        Public Property FileType As String
        Public Property LocalFilePath As String
        Public Property ScannedBy As String
        Public Property ScannedDocumentID As Integer
        Public Property Title As String

    End Class

End Namespace
