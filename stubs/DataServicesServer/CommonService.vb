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

    ' b1
    Public Function GetSystemConfiguration() As SystemConfiguration Implements ICommonDataService.GetSystemConfiguration
        Return If(Table(Of SystemConfiguration).All().FirstOrDefault(), New SystemConfiguration())
    End Function

    Public Function SaveSystemConfiguration(Configuration As SystemConfiguration) As SystemConfiguration Implements ICommonDataService.SaveSystemConfiguration
        Configuration.LastUpdatedDate = Date.Now
        Table(Of SystemConfiguration).Save(Configuration)
        Return Configuration
    End Function

    ''' <summary>The lookup lists; with no code tables kept here, every list is empty.</summary>
    Public Function GetConfiguration() As Configuration Implements ICommonDataService.GetConfiguration
        Dim config As New Configuration()
        For Each p In GetType(Configuration).GetProperties().Where(Function(x) x.CanWrite AndAlso x.PropertyType.IsGenericType)
            p.SetValue(config, Activator.CreateInstance(GetType(List(Of )).MakeGenericType(p.PropertyType.GetGenericArguments())))
        Next
        Return config
    End Function

End Class
