''' <summary>
''' A stored document file (a scanned document): where it is kept on the server and locally,
''' its PDF copy, its kind and who scanned it when.
''' </summary>
Public Interface ITormevoFile
    ReadOnly Property ID As Integer
    ReadOnly Property CanBeDeleted As Boolean
    Property DocumentKey As Integer?
    Property Title As String
    Property DateTimeScanned As DateTime
    Property ScannedBy As String
    Property Comment As String
    Property ServerFilePath As String
    Property LocalFilePath As String
    Property PDFFilePath As String
    Property FileType As Model.TormevoFileType
End Interface
