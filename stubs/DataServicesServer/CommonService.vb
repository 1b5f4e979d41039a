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

    ' --- b8 ---
    Public Sub RestartBatchProcessGroup(BatchGroupID As Integer, FormulaSupplierID As Integer) Implements ICommonDataService.RestartBatchProcessGroup
        For Each g In Table(Of BatchProcessGroup).Where(Function(x) x.BatchGroupID = BatchGroupID)
            g.ProcessStartDateTime = Date.Now
            g.ProcessEndDateTime = Nothing
            g.IsCurrentlyRunning = True
        Next
    End Sub

    Public Function GetFtpConfig(FtpConfigTypeID As Integer) As FtpConfig Implements ICommonDataService.GetFtpConfig
        Return Table(Of FtpConfig).Where(Function(c) c.FtpConfigTypeID = FtpConfigTypeID AndAlso Not c.FormulaSupplierID.HasValue).FirstOrDefault()
    End Function

    Public Function GetFtpConfigByFormulaSupplierID(FormulaSupplierID As Integer) As FtpConfig Implements ICommonDataService.GetFtpConfigByFormulaSupplierID
        Return Table(Of FtpConfig).Where(Function(c) c.FormulaSupplierID = FormulaSupplierID).FirstOrDefault()
    End Function

    Public Function SaveFtpConfig(Config As FtpConfig) As Integer Implements ICommonDataService.SaveFtpConfig
        If Not String.IsNullOrEmpty(Config.Password) Then Config.PasswordE = Text.Encoding.UTF8.GetBytes(Config.Password)
        Return Table(Of FtpConfig).Save(Config)
    End Function

    ' --- end b8 ---
End Class
