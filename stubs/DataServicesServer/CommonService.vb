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
    Public Function GetConfiguration() As Tormevo.Model.Configuration Implements ICommonDataService.GetConfiguration
        Dim config As New Tormevo.Model.Configuration()
        For Each p In GetType(Tormevo.Model.Configuration).GetProperties().Where(Function(x) x.CanWrite AndAlso x.PropertyType.IsGenericType)
            p.SetValue(config, Activator.CreateInstance(GetType(List(Of )).MakeGenericType(p.PropertyType.GetGenericArguments())))
        Next
        Return config
    End Function

    Public Function GetClinic(ClinicID As Integer) As Clinic Implements ICommonDataService.GetClinic
        Return Table(Of Clinic).Find(ClinicID)
    End Function

    Public Function GetClinics() As List(Of Clinic) Implements ICommonDataService.GetClinics
        Return Table(Of Clinic).All()
    End Function

    Public Function GetLocalAgencies() As List(Of LocalAgency) Implements ICommonDataService.GetLocalAgencies
        Return Table(Of LocalAgency).All()
    End Function

    Public Function GetActiveAppUsersByClinicID(ClinicID As Integer) As List(Of AppUser) Implements ICommonDataService.GetActiveAppUsersByClinicID
        Dim userIDs = Table(Of AppUserAppRoleClinic).Where(Function(r) r.ClinicID = ClinicID).Select(Function(r) r.AppUserID).ToList()
        Return Table(Of AppUser).Where(Function(u) u.IsActive AndAlso userIDs.Contains(u.ID))
    End Function

    Public Function SaveWICStaff(Staff As WICStaff) As WICStaff Implements ICommonDataService.SaveWICStaff
        Table(Of WICStaff).Save(Staff)
        Return Staff
    End Function

    Public Sub DeleteWICStaff(WICStaffID As Integer) Implements ICommonDataService.DeleteWICStaff
        Table(Of WICStaff).Remove(WICStaffID)
    End Sub

    ''' <summary>The mail goes to the outbox kept in the store: no mail relay stands behind this server.</summary>
    Public Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean Implements ICommonDataService.SendMail
        Outbox.Enqueue(Message)
        Return True
    End Function

    Public Sub AutodialFamilies(StateAgencyID As Integer, FamilyIDs As List(Of Integer)) Implements ICommonDataService.AutodialFamilies
        For Each familyID In FamilyIDs
            DialQueue.Enqueue(Tuple.Create(StateAgencyID, familyID))
        Next
    End Sub

    Public Function GetAutomatedProcessingTasks() As List(Of AutomatedProcessingTask) Implements ICommonDataService.GetAutomatedProcessingTasks
        Return Table(Of AutomatedProcessingTask).All()
    End Function

    Public Function SaveAutomatedProcessingTask(Task As AutomatedProcessingTask) As Integer Implements ICommonDataService.SaveAutomatedProcessingTask
        Return Table(Of AutomatedProcessingTask).Save(Task)
    End Function

End Class
