Namespace Tormevo.Model
    ''' <summary>
    ''' Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class ScannedDocument
        Inherits ModelBase

        Public Property LocalFilePath As String
        Public Property ServerFilePath As String
        Public Property DocumentKey As String
        Public Property Title As String
        Public Property DateTimeScanned As Date
        Public Property ScannedBy As String
        Public Property Comment As String
        Public Property FileType As TormevoFileType
    End Class
End Namespace
