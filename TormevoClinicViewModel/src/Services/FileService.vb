Namespace Services

    ''' <summary>
    ''' Moves the files of scanned documents and signatures between this PC, where the scanner and
    ''' the signature pad leave them (each record's LocalFilePath, in isolated storage), and the
    ''' server's file store, where they are kept under their file name.
    ''' </summary>
    Public Class FileService

        Private Shared ReadOnly m_Current As New FileService

        Public Shared ReadOnly Property Current As FileService
            Get
                Return m_Current
            End Get
        End Property

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sends the file of Item (any record with a LocalFilePath) to the server. False when the
        ''' record has no file here or the server did not keep it.
        ''' </summary>
        Public Function SaveFile(Of T)(Item As T) As Boolean
            If Item Is Nothing Then Return False
            Dim Path As String = CObj(Item).LocalFilePath
            If String.IsNullOrEmpty(Path) Then Return False
            Dim Content = Framework.FileStorage.ReadLocalFile(Path)
            If Content Is Nothing Then Return False
            Return Model.DataServicesFactory.GetCommonDataservice().SaveStoredFile(IO.Path.GetFileName(Path), Content)
        End Function

        ''' <summary>
        ''' Sends the files of every item; True when all were kept (or there were none).
        ''' </summary>
        Public Function SaveFiles(Of T)(Items As IEnumerable(Of T)) As Boolean
            If Items Is Nothing Then Return True
            Dim AllSaved = True
            For Each _Item In Items
                AllSaved = SaveFile(_Item) AndAlso AllSaved
            Next
            Return AllSaved
        End Function

        ''' <summary>
        ''' Makes sure Item's file is at its LocalFilePath, fetching it from the server when it is not
        ''' here. False when the server has no such file either.
        ''' </summary>
        Public Function GetFile(Of T)(Item As T) As Boolean
            If Item Is Nothing Then Return False
            Dim Path As String = CObj(Item).LocalFilePath
            If String.IsNullOrEmpty(Path) Then Return False
            If Framework.FileStorage.LocalFileExists(Path) Then Return True
            Dim Content = Model.DataServicesFactory.GetCommonDataservice().GetStoredFile(IO.Path.GetFileName(Path))
            If Content Is Nothing OrElse Content.Length = 0 Then Return False
            Framework.FileStorage.SaveToStoredFile(Path, Content)
            Return True
        End Function

        ''' <summary>
        ''' Sends the documents' files and keeps the documents as those of the staff event.
        ''' </summary>
        Public Function SaveScannedDocumentList(StaffEventID As Integer, Documents As List(Of Model.ScannedDocument)) As Boolean
            Return SaveFiles(Documents) AndAlso Model.DataServicesFactory.GetCommonDataservice().SaveStaffEventScannedDocuments(StaffEventID, Documents)
        End Function

        ''' <summary>
        ''' Deletes the files scanned or fetched to this PC.
        ''' </summary>
        Public Sub ClearIsolatedStorageFiles()
            Framework.FileStorage.DeleteFilesInUserStoreForAssemblyFiles()
        End Sub
    End Class

End Namespace
