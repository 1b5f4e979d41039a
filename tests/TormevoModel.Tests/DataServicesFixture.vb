''' <summary>
''' Starts the data-services stand-in (Tormevo.DataServicesServer.exe) on a free loopback port. The
''' client side runs in an application domain of its own whose settings point at it (Mono reads
''' the settings once, so the running domain's can't be changed).
''' </summary>
Public Class DataServicesFixture
    Implements IDisposable

    Private ReadOnly m_Server As Process
    Private ReadOnly m_ClientDomain As AppDomain
    Private ReadOnly m_ClientConfig As String
    Public ReadOnly Client As DataServicesClient
    Public ReadOnly ServerExe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tormevo.DataServicesServer.exe")

    Public Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim address As String = "http://localhost:" & port & "/TormevoServices/"

        Dim onMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        m_Server = Process.Start(New ProcessStartInfo(If(onMono, "mono", ServerExe), If(onMono, """" & ServerExe & """ ", "") & address) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        m_Server.StandardOutput.ReadLine() ' "Data services listening at ..." once the services are open

        Dim settings = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        settings...<add>.Single(Function(a) a.@key = "DataServicesAddress").@value = address
        m_ClientConfig = IO.Path.Combine(IO.Path.GetTempPath(), "Tormevo.Model.Tests." & port & ".config")
        settings.Save(m_ClientConfig)
        m_ClientDomain = AppDomain.CreateDomain("DataServicesClient", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = m_ClientConfig})
        Client = CType(m_ClientDomain.CreateInstanceAndUnwrap(GetType(DataServicesClient).Assembly.FullName, GetType(DataServicesClient).FullName), DataServicesClient)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppDomain.Unload(m_ClientDomain)
        IO.File.Delete(m_ClientConfig)
        m_Server.Kill()
        m_Server.Dispose()
    End Sub

    ''' <summary>Another set of test calls, made in the client's domain.</summary>
    Public Function CreateClient(Of T As MarshalByRefObject)() As T
        Return CType(m_ClientDomain.CreateInstanceAndUnwrap(GetType(T).Assembly.FullName, GetType(T).FullName), T)
    End Function

End Class

''' <summary>The test classes that call the stand-in share one server.</summary>
<CollectionDefinition("DataServices")>
Public Class DataServicesCollection
    Implements ICollectionFixture(Of DataServicesFixture)
End Class

''' <summary>The data-service calls of the tests, made in the client's domain.</summary>
Public Class DataServicesClient
    Inherits MarshalByRefObject

    Public Function GetStateApplicationVersion() As String
        Return DataServicesFactory.GetVersioningDataservice().GetStateApplicationVersion()
    End Function

    Public Function UploadWordTemplate(Content As Byte(), FileName As String) As Boolean
        Return DataServicesFactory.GetDocumentGenerationDataService().UploadWordTemplate(Content, FileName)
    End Function

    Public Function DownloadWordTemplate(FileName As String) As Byte()
        Return DataServicesFactory.GetDocumentGenerationDataService().DownloadWordTemplate(FileName)
    End Function

    Public Function AddOrUpdateUpc(Code As String, FoodSubcategoryID As Integer, PackageTypeID As Integer?) As Integer
        Return DataServicesFactory.GetFoodDataService().AddOrUpdateUpc(New UPC With {.Code = Code, .FoodSubcategoryID = FoodSubcategoryID, .lkPackageTypeID = PackageTypeID})
    End Function

    Public Function GetUpcCodesBySubcategoryID(FoodSubcategoryID As Integer, PackageTypesOnly As Boolean) As String()
        Return DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(FoodSubcategoryID, PackageTypesOnly).Select(Function(u) u.Code).ToArray()
    End Function


    ' Sign-in and fiscal years
    ''' <summary>Saves an active user whose password is stored the way sign-in checks it; returns the ID.</summary>
    Public Function SaveUser(UserName As String, Password As String) As Integer
        Return DataServicesFactory.GetSecurityDataservice().SaveAppUser(New AppUser With {.UserName = UserName, .Password = AppUser.HashPassword(UserName, Password), .IsActive = True, .StartDate = Date.Today})
    End Function

    ''' <summary>Signs in; answers the outcome and the failed attempts counted, e.g. "InvalidPassword 1".</summary>
    Public Function Authenticate(UserName As String, Password As String) As String
        Dim result As AppUser.ReturnCode, status As AssociatedLocationStatus, needsInternalLogin As Boolean, errorMessage As String = Nothing
        Dim user As AppUser = AppUser.AuthenticateUser(UserName, Password, result, status, needsInternalLogin, errorMessage)
        Return result.ToString() & If(user Is Nothing, "", " " & user.FailedAttempts) & If(AppUser.LoggedInUser Is user AndAlso user IsNot Nothing, " signed in", "")
    End Function

    Public Function CurrentFiscalYear(YearType As YearTypeEnum, Description As String, Saved As YearTypeEnum) As String
        FiscalYear.SaveOrUpdateFiscalYear(New FiscalYear With {.Description = Description, .YearTypeID = Saved, .StartDate = Date.Today.AddYears(-1), .EndDate = Date.Today.AddMonths(6)})
        Return FiscalYear.GetCurrent(YearType)?.Description
    End Function

    ''' <summary>Opens two case files for the WIC ID and closes the first; answers "active numbers | closed numbers".</summary>
    Public Function OpenTwoCaseFilesAndCloseOne(WICID As Integer) As String
        Dim first As CaseFile = CaseFile.CreateCaseFile(WICID)
        Dim second As CaseFile = CaseFile.CreateCaseFile(WICID)
        first.DateClosed = Date.Today
        DataServicesFactory.GetVendorDataservice().SaveCaseFile(first)
        Dim numbers = Function(status As String) String.Join(",", CaseFile.GetCaseFiles("", Nothing, status, WICID.ToString(), 0).Select(Function(c) c.CaseFileNumber - first.CaseFileNumber))
        Return numbers("Active") & "|" & numbers("Closed")
    End Function



    ''' <summary>Saves a new family through the model (as a guardian update does); returns its ID.</summary>
    Public Function SaveFamily(WicId As Integer) As Integer
        Dim family As New Family With {.WicId = WicId}
        family.UpdateParentGuardian1()
        Return family.ID
    End Function

    Public Function GetWicID(FamilyID As Integer) As String
        Return Family.GetWicID(FamilyID)
    End Function

    ''' <summary>Saves risk settings of that name and reads the current ones back: (name, first code, last code).</summary>
    Public Function SaveAndReadRiskSettings(Name As String, CodeFormat As String) As String()
        Dim setting As New VendorRiskAnalysisSetting With {.NewVendorName = Name}
        setting.Save()
        Dim current = VendorRiskAnalysis.GetRiskSettings(Nothing, CodeFormat)
        Return {current.NewVendorName, current.LowVarianceInPriceCode, current.TotalHighRiskAssessmentCode}
    End Function

End Class

''' <summary>Families as the applicant (intake) screen saves them, for the tests' clients.</summary>
Friend Module Intake

    ''' <summary>A family at the clinic speaking the clinic's language (ApplicantVM.OnSave) with one woman of that name; the woman as saved.</summary>
    Friend Function NewWoman(ClinicID As Integer, FirstName As String, LastName As String) As Woman
        Dim family As New Family With {.ClinicID = ClinicID, .lkLanguageSpokenID = Clinic.GetClinic(ClinicID).Configuration.lkLanguageSpokenID}
        Dim woman As New Woman With {.FirstName = FirstName, .LastName = LastName, .DateOfBirth = #1994-04-04#, .IsWoman = True}
        Assert.True(family.SaveFamilyAndIndividuals(New List(Of Individual) From {woman}))
        Return woman
    End Function

End Module
