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

    ' b2: call list criteria and counties
    Public Function GetCallListCriterias() As List(Of CallListCriteria) Implements ICommonDataService.GetCallListCriterias
        Return Table(Of CallListCriteria).All()
    End Function

    Public Function SaveCallListCriteria(Criteria As CallListCriteria) As Integer Implements ICommonDataService.SaveCallListCriteria
        Return Table(Of CallListCriteria).Save(Criteria)
    End Function

    Public Function GetCounties() As List(Of County) Implements ICommonDataService.GetCounties
        Return Table(Of County).All()
    End Function

    Public Function SaveCommentThread(CommentThread As CommentThread) As Integer Implements ICommonDataService.SaveCommentThread
        Return Table(Of CommentThread).Save(CommentThread)
    End Function

    Public Function SaveComments(Comments As List(Of Comment)) As List(Of Integer) Implements ICommonDataService.SaveComments
        Return Comments.Select(Function(c) Table(Of Comment).Save(c)).ToList()
    End Function

    Public Function GetComments(CommentThreadID As Integer) As List(Of Comment) Implements ICommonDataService.GetComments
        Return Table(Of Comment).Where(Function(c) c.CommentThreadID = CommentThreadID)
    End Function

End Class
