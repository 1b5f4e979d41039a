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

        ''' <summary>
        ''' Saves one scanned document as it is created (screens save each row at once, so rows saved
        ''' before a failing one stay saved); returns the ID it is stored under.
        ''' </summary>
        Public Shared Function SaveScannedDocument(Document As ScannedDocument) As Integer
            Return DataServicesFactory.GetCommonDataService().SaveScannedDocument(Document)
        End Function
    End Class
End Namespace
