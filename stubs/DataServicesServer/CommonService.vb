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

    ' b7: appointments, clinic hours and calendar operations
    Public Function AddOrUpdateToCommunicationQueue(Queue As CommunicationQueue) As Integer Implements ICommonDataService.AddOrUpdateToCommunicationQueue
        Return Table(Of CommunicationQueue).Save(Queue)
    End Function

    Public Function AddOrUpdateToCommunicationQueueResults(Queue As CommunicationQueue, DocumentXaml As String) As Boolean Implements ICommonDataService.AddOrUpdateToCommunicationQueueResults
        SentCommunicationDocuments(Table(Of CommunicationQueue).Save(Queue)) = DocumentXaml
        Return True
    End Function

    Public Function GetCommunicationTemplate(CommunicationTypeID As Integer, TemplateTypeID As Integer) As CommunicationTemplate Implements ICommonDataService.GetCommunicationTemplate
        Return Table(Of CommunicationTemplate).Where(Function(t) t.CommunicationTypeID = CommunicationTypeID AndAlso t.ctCommunicationTemplateTypeID = TemplateTypeID).FirstOrDefault()
    End Function

End Class
