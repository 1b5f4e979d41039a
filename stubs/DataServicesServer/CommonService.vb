''' <summary>
''' Stand-in for the common service: checked-out clinics from the store, a TCP check of a server,
''' uploaded text files read from the UploadedDirectory folder, and state agencies and Phalcon
''' messages kept in the store.
''' </summary>
Public Class CommonService
    Implements ICommonDataService

    Public Function GetAllCheckoutedClinicIDs() As String Implements ICommonDataService.GetAllCheckoutedClinicIDs
        Return String.Join(",", CheckOuts.Keys.OrderBy(Function(id) id))
    End Function

    Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements ICommonDataService.IsServerAvailable
        Using client As New Net.Sockets.TcpClient()
            Try
                Return client.ConnectAsync(Server, Port).Wait(Timeout)
            Catch ex As AggregateException
                Return False
            End Try
        End Using
    End Function

    Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements ICommonDataService.ReadAllTextUpload
        Dim upload As String = Path.Combine(If(ConfigurationManager.AppSettings("UploadedDirectory"), ""), Path.GetFileName(FileName))
        If Not File.Exists(upload) Then
            ErrorDescription = "Uploaded file not found: " & FileName
            Return False
        End If
        FileStream = File.ReadAllText(upload)
        Return True
    End Function

    Public Function GetStateAgencies() As List(Of StateAgency) Implements ICommonDataService.GetStateAgencies
        Return Table(Of StateAgency).All()
    End Function

    Public Function GetPhalconMessages(MessageControlID As String) As List(Of PhalconMessage) Implements ICommonDataService.GetPhalconMessages
        Return Table(Of PhalconMessage).Where(Function(m) m.MessageControlID = MessageControlID)
    End Function

    ' b4: stored files of scanned documents and signatures
    ''' <summary>Files kept by file name (case-insensitive).</summary>
    Private Shared ReadOnly StoredFiles As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The IDs of each staff event's scanned documents.</summary>
    Private Shared ReadOnly StaffEventDocuments As New System.Collections.Concurrent.ConcurrentDictionary(Of Integer, List(Of Integer))

    Public Function SaveStoredFile(FileName As String, Content As Byte()) As Boolean Implements ICommonDataService.SaveStoredFile
        StoredFiles(FileName) = Content
        Return True
    End Function

    Public Function GetStoredFile(FileName As String) As Byte() Implements ICommonDataService.GetStoredFile
        Dim Content As Byte() = Nothing
        StoredFiles.TryGetValue(FileName, Content)
        Return Content
    End Function

    Public Function SaveStaffEventScannedDocuments(StaffEventID As Integer, Documents As List(Of ScannedDocument)) As Boolean Implements ICommonDataService.SaveStaffEventScannedDocuments
        If Documents Is Nothing Then Return False
        For Each d In Documents
            Table(Of ScannedDocument).Save(d)
        Next
        StaffEventDocuments(StaffEventID) = Documents.Select(Function(d) d.ID).ToList()
        Return True
    End Function

End Class
