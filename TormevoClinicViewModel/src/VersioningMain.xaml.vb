Imports System.IO
Imports Microsoft.SqlServer.Management.Smo
Imports System.Management
Imports System.Text.RegularExpressions
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.Database.MsSql.DatabaseMaintenance
Imports Tormevo.ProxyService
Imports Microsoft.Web.Administration
Imports System.ServiceModel
Imports Ionic.Zip
Imports MessageBox = System.Windows.Forms.MessageBox

Partial Public Class VersioningMain
    Inherits ViewModelBase

#Region " Public Members "
    ''' <summary>
    ''' Construction runs Initialize at once, so creating this view model also hands the hub upgrade
    ''' to the asynchronous task runner.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' A DisconnectedHUB client gets only a notice and returns before any field is set or task
    ''' started. Any other client type clears the page-loading flag, parses the local SQL server
    ''' name and the web services host from the disconnected parameters, starts UpdateHubVersion,
    ''' and then fills UpdatedVersion from the state service and CurrentVersion from this assembly's
    ''' version.
    ''' </summary>
    Public Sub Initialize()
        If DataSyncMain.ClientType = ClientTypeEnum.DisconnectedHUB Then
            MessageBox.Show("Please notify administrator to update the Hub Software")
            Exit Sub
        End If

        IsPageLoading = False
        RaisePropertyChanged("IsPageLoading") 'hard-coded page load spinner

        ' Only the first segment of the connection string is used, so the data source must be its
        ' first key. For example, "Data Source=HUB01\SQL;Initial Catalog=X" gives "HUB01\SQL". If
        ' another key came first, that whole segment would be kept as the server name.
        Dim conArr = DisconnectedParameters.DatabaseConnectionString.Split(";"c)
        m_LocalDBServer = conArr(0).Replace("Data Source=", "")
        ' This host is used for the ADSI and WMI paths built in GetSiteByName and InvokeIIsSite.
        m_IIsHostName = DisconnectedParameters.WebServicesLocation

        ' UpdateHubVersion reads UpdatedVersion and CurrentVersion, which are assigned on the next
        ' two lines.
        StartAsynchronousTasks(New Action() {AddressOf Me.UpdateHubVersion})
        UpdatedVersion = DataServicesFactory.GetVersioningDataservice().GetStateApplicationVersion
        CurrentVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Sub

#End Region
#Region " Private Members "
    ''' <summary>
    ''' Set by BackupDatabase and read again by RestoreDatabase to build the same .bak file path, so
    ''' a restore depends on a backup having run earlier in this instance.
    ''' </summary>
    Private m_DBBackupPath As String
    Private m_CurrentVersionPath As String
    ''' <summary>
    ''' Holds the result of the last InvokeIIsSite call made through IIsMaintenance.
    ''' </summary>
    Private m_IIsStateSuccess As Boolean
    ''' <summary>
    ''' Holds the result of ExecuteSQLScriptFiles when it is run through ExecuteSqlScriptSMO.
    ''' </summary>
    Private m_SqlScriptSuccess As Boolean
#End Region

#Region " Class Scoped Variables "
    ''' <summary>
    ''' The release location returned by the versioning data service. A value starting with "http"
    ''' makes UpdateHubVersion download the zip and certificate from it.
    ''' </summary>
    Private m_TormevoSourceReleasePath As String = String.Empty
    ''' <summary>
    ''' The IIS site identifier that GetSiteByName resolves from the site name, used to build the
    ''' WMI query.
    ''' </summary>
    Private m_SiteIdName As String
    Private m_SqlScriptString As String
    Private m_ExecutingPath As String
    ''' <summary>
    ''' Receives the "modified" out flag from each ModifyAccessRule call in the Create…Path helpers.
    ''' </summary>
    Private m_Modified As Boolean
    Private m_StopUpdaterReason As String
    ''' <summary>
    ''' The backup folder for the hub web root. RollbackAll and RollbackTormevo copy it back and
    ''' then delete it.
    ''' </summary>
    Private m_CreateBackupVersionPath As String
    Private m_UrlValidation As Boolean
    ''' <summary>
    ''' Created in UpdateHubVersion just before the downloads. DownloadURLFiles reuses this instance
    ''' and disposes it when its loop ends.
    ''' </summary>
    Private m_WebClient As Net.WebClient
    ''' <summary>
    ''' Message prefixes: one tab for step messages and two tabs for the per-file lines written by
    ''' the copy and delete helpers.
    ''' </summary>
    Private m_SingleTab As String = vbTab
    Private m_DoubleTab As String = vbTab & vbTab
    ''' <summary>
    ''' Working root for all temporary upgrade folders. The ReadOnly paths below are built from it
    ''' at construction; for example, the upgrade folder becomes
    ''' C:\temp\Tormevo\Tormevo\Version\Upgrade.
    ''' </summary>
    Private m_LocalAppDir As String = "C:\temp\Tormevo"
    ''' <summary>
    ''' Field initializers run in declaration order, so m_LocalAppDir is already set when these
    ''' three paths are joined with the constants.
    ''' </summary>
    Private ReadOnly m_DBBackUpDirPath As String = m_LocalAppDir & "\" & c_DBBackUpDirName
    Private ReadOnly m_BackUpDirPath As String = m_LocalAppDir & "\" & c_BackUpDirName
    Private ReadOnly m_CurrentVerPath As String = m_LocalAppDir & "\" & c_CurrentVerDirName
    Private m_SqlScriptFileList As Dictionary(Of Int32, String())
    Private m_VersionUpdates As Dictionary(Of Int32, String)
    Private m_VersionCurCount As Int32 = 0
    Private m_LocalDBServer As String
    Private m_IIsHostName As String


#End Region

#Region " Constants "
    Private Const c_DBBackUpDirName As String = "Tormevo\Version\DBBkup\Temp"
    Private Const c_BackUpDirName As String = "Tormevo\Version\CurVerBkup\Temp"
    Private Const c_CurrentVerDirName As String = "Tormevo\Version\Upgrade"
    ''' <summary>
    ''' The hub web root. It is backed up, the release zip is extracted over it, and the
    ''' TormevoServices application is mapped beneath it.
    ''' </summary>
    Private Const c_TormevoLocalHubPath As String = "C:\inetpub\wwwroot"
    ''' <summary>
    ''' Database name used by the SMO script runner and by the backup and restore connection
    ''' strings.
    ''' </summary>
    Private Const c_LocalDBName As String = "Tormevo_Dev"
    ''' <summary>
    ''' The IIS site looked up both through ServerManager in UpdateHubVersion and through ADSI in
    ''' GetSiteByName.
    ''' </summary>
    Private Const c_IIsSiteName As String = "Default Web Site"
    ''' <summary>
    ''' Set while UpdateHubVersion locates the site. It is reused later to start the site, to add or
    ''' remap the services application, and by RollbackAll.
    ''' </summary>
    Private m_ServerManager As ServerManager
    Private m_Site As Site

    ''' <summary>
    ''' InvokeIIsSite passes State.ToString as the WMI method name, so the member names themselves
    ''' (Start, Stop, Pause) are what gets invoked. Renaming a member changes the call.
    ''' </summary>
    Public Enum eStatesIIs
        Start = 2
        [Stop] = 4
        Pause = 6
    End Enum

    ''' <summary>
    ''' StopUpdater tests these values with HasFlag. Because they are not single bits (6 is 2 plus
    ''' 4), one value can match several branches; StopUpdater walks through the cases.
    ''' </summary>
    Public Enum eStopUpdaterPriority
        Immediate = 2
        RollbackDatabase = 4
        RollbackTormevo = 6
        RollbackAll = 8
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' Copies version information from the solution
    ''' </summary>
    ''' <remarks></remarks>

    Public Property CurrentVersion As String
    ''' <summary>
    ''' Set in Initialize from the state service. UpdateHubVersion uses it to name the release zip
    ''' ("V_" plus the version plus ".zip") and the Application Files folder.
    ''' </summary>
    Public Property UpdatedVersion As String

    ''' <summary>
    ''' Number of the version to be upgraded from ADMINISTRATION screen
    ''' </summary>
    ''' <remarks></remarks>

    Private m_VersionNumber As String
    ''' <summary>
    ''' UpdateHubVersion first stores the state version here and then overwrites it with a "from …
    ''' to …" sentence for display.
    ''' </summary>
    Public Property VersionNumber() As String
        Get
            Return m_VersionNumber
        End Get
        Set(value As String)
            m_VersionNumber = value
            RaisePropertyChanged("VersionNumber")
        End Set
    End Property

    ''' <summary>
    ''' Button enabled on Versioning screen until versioning process is complete
    ''' </summary>
    ''' <remarks></remarks>

    Private m_ButtonEnabled As Boolean
    ''' <summary>
    ''' Set to False when the upgrade starts. It becomes True again after a successful upgrade, or
    ''' when the error box raised by StopUpdater is closed.
    ''' </summary>
    Public Property ButtonEnabled() As Boolean
        Get
            Return m_ButtonEnabled
        End Get
        Set(value As Boolean)
            m_ButtonEnabled = value
            RaisePropertyChanged("ButtonEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Sets status of vertical progress bar
    ''' </summary>
    ''' <remarks></remarks>

    Private m_IsIndeterminateProgress As Boolean
    ''' <summary>
    ''' Switched on around IIS start and stop steps, whose duration is unknown, and off for stages
    ''' that report numeric progress through CurrentTaskProgress.
    ''' </summary>
    Public Property IsIndeterminateProgress() As Boolean
        Get
            Return m_IsIndeterminateProgress
        End Get
        Set(value As Boolean)
            m_IsIndeterminateProgress = value
            RaisePropertyChanged("IsIndeterminateProgress")
        End Set
    End Property

    ''' <summary>
    ''' Label on application versioning in progress 
    ''' </summary>
    ''' <remarks></remarks>

    Private m_CurrentTaskProgressLabel As String
    Public Property CurrentTaskProgressLabel() As String
        Get
            Return m_CurrentTaskProgressLabel
        End Get
        Set(value As String)
            m_CurrentTaskProgressLabel = value
            RaisePropertyChanged("CurrentTaskProgressLabel")
        End Set
    End Property

    ''' <summary>
    ''' Contains success, failure and version information strings recieved from version process events
    ''' </summary>
    ''' <remarks></remarks>

    Private m_VersioningMessageCollection As New Framework.ThreadSafeObservableCollection(Of String)
    ''' <summary>
    ''' The setter ignores the assigned value and only raises the change notice, so bindings always
    ''' see the single instance created at field initialization. All progress messages are added to
    ''' that instance.
    ''' </summary>
    Public Property VersioningMessageCollection As Framework.ThreadSafeObservableCollection(Of String)
        Get
            Return m_VersioningMessageCollection
        End Get
        Set(value As Framework.ThreadSafeObservableCollection(Of String))
            RaisePropertyChanged("VersioningMessageCollection")
        End Set
    End Property

    ''' <summary>
    ''' Changes to true when UpgradeError is true
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeError As Boolean
    Public Property UpgradeError As Boolean
        Get
            Return m_UpgradeError
        End Get
        Set(value As Boolean)
            m_UpgradeError = value
            RaisePropertyChanged("UpgradeError")
        End Set
    End Property

    ''' <summary>
    ''' Status of the versioning process as it prepares to upgrade, the database and 
    ''' files for the progress bar 
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeErrorStatus As String
    ''' <summary>
    ''' Set to "Running" by UpgradeErrorBindingVM and to "Success" by StopUpdater once a rollback
    ''' method returns. Those methods catch their own errors, so failures inside them still end in
    ''' "Success" here.
    ''' </summary>
    Public Property UpgradeErrorStatus() As String
        Get
            Return m_UpgradeErrorStatus
        End Get
        Set(value As String)
            m_UpgradeErrorStatus = value
            RaisePropertyChanged("UpgradeErrorStatus")
        End Set
    End Property

    ''' <summary>
    ''' Name of the Upgrade Error stage
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeErrorName As String
    ''' <summary>
    ''' A non-empty name also turns the error image on. Setting null or empty leaves the image flag
    ''' as it was rather than hiding it.
    ''' </summary>
    Public Property UpgradeErrorName() As String
        Get
            Return m_UpgradeErrorName
        End Get
        Set(value As String)
            m_UpgradeErrorName = value

            If (Not (String.IsNullOrEmpty(value))) Then
                UpgradeErrorImageVisible = True
            End If

            RaisePropertyChanged("UpgradeErrorName")
        End Set
    End Property

    'Shows visual image with success, failure
    Private m_UpgradeErrorImageVisible As Boolean
    Public Property UpgradeErrorImageVisible() As Boolean
        Get
            Return m_UpgradeErrorImageVisible
        End Get
        Set(value As Boolean)
            m_UpgradeErrorImageVisible = value
            RaisePropertyChanged("UpgradeErrorImageVisible")
        End Set
    End Property


    ''' <summary>
    ''' Changes to true when UpgradeFinalizing is running 
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeFinalizing As Boolean
    Public Property UpgradeFinalizing As Boolean
        Get
            Return m_UpgradeFinalizing
        End Get
        Set(value As Boolean)
            m_UpgradeFinalizing = value
            RaisePropertyChanged("UpgradeFinalizing")
        End Set
    End Property


    ''' <summary>
    ''' Status of the versioning process's finalizing activity
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeFinalizingStatus As String
    Public Property UpgradeFinalizingStatus() As String
        Get
            Return m_UpgradeFinalizingStatus
        End Get
        Set(value As String)
            m_UpgradeFinalizingStatus = value
            RaisePropertyChanged("UpgradeFinalizingStatus")
        End Set
    End Property

    ''' <summary>
    ''' Name of the Upgrade finalizing stage
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeFinalizingName As String
    ''' <summary>
    ''' A non-empty name also turns the finalizing image on. Clearing the name does not hide the
    ''' image.
    ''' </summary>
    Public Property UpgradeFinalizingName() As String
        Get
            Return m_UpgradeFinalizingName
        End Get
        Set(value As String)
            m_UpgradeFinalizingName = value

            If (Not (String.IsNullOrEmpty(value))) Then
                UpgradeFinalizingImageVisible = True
            End If

            RaisePropertyChanged("UpgradeFinalizingName")
        End Set
    End Property

    'Shows visual image with success, failure
    Private m_UpgradeFinalizingImageVisible As Boolean
    Public Property UpgradeFinalizingImageVisible() As Boolean
        Get
            Return m_UpgradeFinalizingImageVisible
        End Get
        Set(value As Boolean)
            m_UpgradeFinalizingImageVisible = value
            RaisePropertyChanged("UpgradeFinalizingImageVisible")
        End Set
    End Property


    ''' <summary>
    ''' Changes to true when UpgradeRunning is running 
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeRunning As Boolean
    Public Property UpgradeRunning As Boolean
        Get
            Return m_UpgradeRunning
        End Get
        Set(value As Boolean)
            m_UpgradeRunning = value
            RaisePropertyChanged("UpgradeRunning")
        End Set
    End Property

    ''' <summary>
    ''' Status of the versioning process's Running activity
    ''' </summary>
    ''' <remarks></remarks>
    Private m_UpgradeRunningStatus As String
    Public Property UpgradeRunningStatus() As String
        Get
            Return m_UpgradeRunningStatus
        End Get
        Set(value As String)
            m_UpgradeRunningStatus = value
            RaisePropertyChanged("UpgradeRunningStatus")
        End Set
    End Property

    ''' <summary>
    ''' Name of the Upgrade Running stage
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradeRunningName As String
    ''' <summary>
    ''' A non-empty name also turns the running image on. Clearing the name does not hide the image.
    ''' </summary>
    Public Property UpgradeRunningName() As String
        Get
            Return m_UpgradeRunningName
        End Get
        Set(value As String)
            m_UpgradeRunningName = value

            If (Not (String.IsNullOrEmpty(value))) Then
                UpgradeRunningImageVisible = True
            End If

            RaisePropertyChanged("UpgradeRunningName")
        End Set
    End Property

    'Shows visual image with success, failure
    Private m_UpgradeRunningImageVisible As Boolean
    Public Property UpgradeRunningImageVisible() As Boolean
        Get
            Return m_UpgradeRunningImageVisible
        End Get
        Set(value As Boolean)
            m_UpgradeRunningImageVisible = value
            RaisePropertyChanged("UpgradeRunningImageVisible")
        End Set
    End Property

    ''' <summary>
    ''' Changes to true when UpgradePrep is running 
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradePrep As Boolean
    Public Property UpgradePrep As Boolean
        Get
            Return m_UpgradePrep
        End Get
        Set(value As Boolean)
            m_UpgradePrep = value
            RaisePropertyChanged("UpgradePrep")
        End Set
    End Property


    ''' <summary>
    ''' Status of the versioning process's running activity
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradePrepStatus As String
    Public Property UpgradePrepStatus() As String
        Get
            Return m_UpgradePrepStatus
        End Get
        Set(value As String)
            m_UpgradePrepStatus = value
            RaisePropertyChanged("UpgradePrepStatus")
        End Set
    End Property

    ''' <summary>
    ''' Name of the upgrade running stage
    ''' </summary>
    ''' <remarks></remarks>

    Private m_UpgradePrepName As String
    ''' <summary>
    ''' A non-empty name also turns the prep image on. Clearing the name does not hide the image.
    ''' </summary>
    Public Property UpgradePrepName() As String
        Get
            Return m_UpgradePrepName
        End Get
        Set(value As String)
            m_UpgradePrepName = value

            If (Not (String.IsNullOrEmpty(value))) Then
                UpgradePrepImageVisible = True
            End If

            RaisePropertyChanged("UpgradePrepName")
        End Set
    End Property

    'Shows visual image with success, failure
    Private m_UpgradePrepImageVisible As Boolean
    Public Property UpgradePrepImageVisible() As Boolean
        Get
            Return m_UpgradePrepImageVisible
        End Get
        Set(value As Boolean)
            m_UpgradePrepImageVisible = value
            RaisePropertyChanged("UpgradePrepImageVisible")
        End Set
    End Property


    ''' <summary>
    ''' To let user to see the current task in progress before finishing
    ''' </summary>
    ''' <remarks></remarks>

    Private m_CurrentTaskProgress As Double = 0
    ''' <summary>
    ''' The copy and delete helpers add to this value one file at a time, so each stage resets it to
    ''' 0 before starting. It is not clamped and can end above or below 100.
    ''' </summary>
    Public Property CurrentTaskProgress() As Double
        Get
            Return m_CurrentTaskProgress
        End Get
        Set(value As Double)
            m_CurrentTaskProgress = value
            RaisePropertyChanged("CurrentTaskProgress")
        End Set
    End Property

#End Region

#Region "Update Disconnected Hub"
    ''' <summary>
    ''' Rewrites the ClickOnce client config inside the versioned Application Files folder. It finds
    ''' the host in the first https endpoint, up to "/TormevoServices", and replaces every
    ''' occurrence of that host in the file with this machine's name. It then points three named
    ''' services back at the host that SyncServiceClient's configured endpoint uses. Every
    ''' validation failure shows a message box and returns False, which the caller turns into an
    ''' exception and a full rollback.
    ''' </summary>
    Private Function ModifyAppConfigFile(filePath As String) As Boolean
        Dim serverName As String
        Dim hubName As String = Environment.MachineName

        If Not Directory.Exists(filePath) Then
            MessageBox.Show(filePath, "Deployment Folder not exists")
            Return False
        End If

        Dim configFile As String = Path.Combine(filePath, "Tormevo.Clinic.View.exe.config.deploy")
        If Not IO.File.Exists(configFile) Then
            MessageBox.Show("App Config File not exist", configFile)
            Return False
        End If

        Dim content As String = IO.File.ReadAllText(configFile)
        ' Files under 100 characters count as empty, so a truncated config is rejected before any
        ' search runs.
        If content.Length < 100 Then
            MessageBox.Show("Empty App Config File", configFile)
            Return False
        End If

        ' Only the first https endpoint is inspected. Its host is taken as the host used
        ' throughout the file.
        Dim startIndex As Integer = content.IndexOf("<endpoint address=""https://")
        If startIndex < 0 Then
            MessageBox.Show("endpoint not found", "config file format error")
            Return False
        End If

        ' After skipping the prefix, startIndex points at the host's first character, and length
        ' is the distance to "/TormevoServices". Substring(startIndex, length) is therefore the
        ' host, plus its port if one is present.
        startIndex = startIndex + "<endpoint address=""https://".Length
        Dim remainder As String = content.Substring(startIndex)
        Dim length As Integer = remainder.IndexOf("/TormevoServices")
        If length < 0 Then
            MessageBox.Show("Server name not found", "App Config file error")
            Return False
        End If

        serverName = content.Substring(startIndex, length)
        ' Replace is plain text across the whole file, so the host is also swapped anywhere else
        ' it appears, not only inside endpoint elements.
        content = content.Replace(serverName, hubName)

        ' The client is built from its default configuration only to read the host of its
        ' endpoint. That host is where the three sync-related services will point.
        Dim syncClient As New SyncService.SyncServiceClient()
        serverName = syncClient.Endpoint.Address.Uri.Host
        ' With hub "HUB1" and server "SRV", the SyncService URL built with HUB1 is replaced by the
        ' same URL built with SRV. Every other service keeps the hub host that was written just
        ' above.
        content = ResetDisconnectedServiceEndpoints("VersioningDataService", hubName, serverName, content)
        content = ResetDisconnectedServiceEndpoints("DataSyncDataService", hubName, serverName, content)
        content = ResetDisconnectedServiceEndpoints("SyncService", hubName, serverName, content)
        IO.File.WriteAllText(configFile, content)
        Return True
    End Function

    ''' <summary>
    ''' Builds the hub and server URLs for one service from the same format and swaps every exact,
    ''' case-sensitive match. When the hub URL is absent, the content comes back unchanged.
    ''' </summary>
    Private Function ResetDisconnectedServiceEndpoints(svcName As String, hubName As String, svrName As String, content As String) As String
        Dim urlFormat As String = "https://{0}/TormevoServices/{1}"
        Dim hubUrl As String = String.Format(urlFormat, hubName, svcName)
        Dim serverUrl As String = String.Format(urlFormat, svrName, svcName)
        Return content.Replace(hubUrl, serverUrl)
    End Function

    ''' <summary>
    ''' Rewrites the services web.config in three passes: the InventoryContext provider connection
    ''' string, the IsDisconnectedHub flag, and the endpoint host plus the data service assembly
    ''' path. A missing key or provider text throws. Other format problems show a message box and
    ''' return False. The file is written only when every pass succeeds, so an early return leaves
    ''' it untouched.
    ''' </summary>
    Private Function ModifyWebConfigFile(filePath As String, connString As String) As Boolean
        Dim configFile As String = Path.Combine(filePath, "web.config")
        ' There is no existence check, so a missing web.config surfaces as an exception from
        ' ReadAllText, which the caller's handler reports.
        Dim content As String = IO.File.ReadAllText(configFile)

        If content.Length < 100 Then
            MessageBox.Show("Empty web.config file")
            Return False
        End If

        Dim searchKey As String = "InventoryContext"
        Dim searchText As String = "provider connection string=&quot;"
        Dim startIndex As Integer = content.IndexOf(searchKey)
        If startIndex < 0 Then Throw New Exception("Connection <" & searchKey & "> is not found in web.config file")

        ' The provider text is searched only after the InventoryContext key, so connection strings
        ' defined earlier in the file are skipped.
        startIndex = content.IndexOf(searchText, startIndex)
        If startIndex < 0 Then Throw New Exception("provider connection string not found in connection definition of web.config file")
        startIndex = startIndex + searchText.Length

        Dim length As Integer = content.Substring(startIndex).IndexOf("&quot")
        If length < 0 Then
            MessageBox.Show("Connection string format error", "Web Config file error")
            Return False
        End If

        ' The text between the encoded quotes is the old connection string. Every identical copy
        ' of it in the file is replaced by connString.
        searchText = content.Substring(startIndex, length)
        Dim newContent As String = content.Replace(searchText, connString)

        'Mark the web services as running on a disconnected hub
        Dim hubKey As String = "IsDisconnectedHub"
        searchText = hubKey & """ value=""false"""
        If Not newContent.Contains(hubKey) Then
            ' The new add element goes one character before the closing appSettings tag. If that
            ' tag is missing, the index becomes negative and Insert throws.
            startIndex = newContent.IndexOf("</appSettings>") - 1
            newContent = newContent.Insert(startIndex, vbTab & "<add key=""IsDisconnectedHub"" value=""true""/>" & vbCrLf)
        ElseIf newContent.Contains(searchText) Then
            newContent = newContent.Replace(searchText, hubKey & """ value=""true""")
        End If

        ' When an empty endpoint address is present, the whole endpoint-host pass is skipped.
        ' Otherwise the first https endpoint must exist past index 0, and its host must be between
        ' 1 and 99 characters long.
        searchText = "<endpoint address="""""
        startIndex = newContent.IndexOf(searchText)
        If startIndex < 0 Then
            searchText = "<endpoint address=""https://"
            startIndex = newContent.IndexOf(searchText)
            If startIndex > 0 Then
                startIndex = startIndex + searchText.Length
                length = newContent.Substring(startIndex).IndexOf("/TormevoServices")
                If length > 0 AndAlso length < 100 Then
                    searchText = newContent.Substring(startIndex, length)
                    ' As in the client config, this replaces every occurrence of the old host in
                    ' the file with the machine name.
                    newContent = newContent.Replace(searchText, Environment.MachineName)
                Else
                    MessageBox.Show("Web service endpoint address incorrect")
                    Return False
                End If
            Else
                MessageBox.Show("Web services endpoint address not found")
                Return False
            End If
        End If

        ' Takes the text from the start of the value through "Tormevo.DataServices.dll" and
        ' replaces it with the deployment folder path. For example,
        ' C:\inetpub\wwwroot\TormevoServices becomes
        ' C:\inetpub\wwwroot\TormevoServices/bin/Tormevo.DataServices.dll. A length of 0, meaning
        ' the value is only the file name, is rejected.
        searchText = "DataService_AssemblyPath"" value="""
        startIndex = newContent.IndexOf(searchText)
        If startIndex > 0 Then
            startIndex = startIndex + searchText.Length
            searchKey = "Tormevo.DataServices.dll"
            length = newContent.Substring(startIndex).IndexOf(searchKey)
            If length > 0 Then
                searchText = newContent.Substring(startIndex, length + searchKey.Length)
                newContent = newContent.Replace(searchText, filePath & "/bin/" & searchKey)
            Else
                MessageBox.Show("DataService Assembly Path incorrect")
                Return False
            End If
        Else
            MessageBox.Show("DataService Assembly Path not found")
            Return False
        End If

        IO.File.WriteAllText(configFile, newContent)
        Return True
    End Function

    ''' <summary>
    ''' Recursively renames each *.deploy file by dropping its last extension, so "a.dll.deploy"
    ''' becomes "a.dll". MoveTo throws if a file with the target name already exists.
    ''' </summary>
    Private Sub RemoveDeployExtension(dir As DirectoryInfo)
        For Each deployFile As FileInfo In dir.GetFiles("*.deploy")
            Dim newName As String = Path.Combine(deployFile.DirectoryName, Path.GetFileNameWithoutExtension(deployFile.Name))
            deployFile.MoveTo(newName)
        Next

        For Each subDir As DirectoryInfo In dir.GetDirectories()
            RemoveDeployExtension(subDir)
        Next
    End Sub

    ''' <summary>
    ''' Recursively appends ".deploy" to every file except those whose extension is exactly
    ''' ".manifest". This includes files that had no .deploy suffix before RemoveDeployExtension
    ''' ran.
    ''' </summary>
    Private Sub RestoreDeployExtension(dir As DirectoryInfo)
        For Each deployFile As FileInfo In dir.GetFiles()
            If deployFile.Extension <> ".manifest" Then
                deployFile.MoveTo(deployFile.FullName & ".deploy")
            End If
        Next

        For Each subDir As DirectoryInfo In dir.GetDirectories()
            RestoreDeployExtension(subDir)
        Next
    End Sub

    ''' <summary>
    ''' Runs the whole hub upgrade in order: fetch the release zip and certificate, locate the IIS
    ''' site, back up the web root, extract the release and customize and re-sign it, delete the
    ''' temporary folders, then start the site and map TormevoServices. Each stage sets its status,
    ''' logs to the message collection, and on failure calls StopUpdater and exits. Only a failure
    ''' during extraction and customization asks for RollbackAll; every other failure uses
    ''' Immediate.
    ''' </summary>
    Private Sub UpdateHubVersion()
        VersionNumber = DataServicesFactory.GetVersioningDataservice().GetStateApplicationVersion()
        UpgradePrep = True
        UpgradePrepName = "Preparing for disconnected upgrade..."
        UpgradePrepImageVisible = True
        UpgradeRunning = True
        UpgradeRunningName = "Executing disconnected upgrade..."
        UpgradeRunningImageVisible = True
        UpgradeFinalizing = True
        UpgradeFinalizingName = "Finalizing disconnected upgrade..."
        UpgradeFinalizingImageVisible = True
        VersionNumber = "Updating disconnected HUB to from version: " & CurrentVersion & " to version: " & UpdatedVersion

        Dim zipFileName As String = "V_" & UpdatedVersion & ".zip"
        IsIndeterminateProgress = False
        ButtonEnabled = False
        ClearAllValidationErrors()
        UpgradePrepStatus = "Running"
        m_VersioningMessageCollection.Add("Tormevo disconnected HUB upgrade...")

        ' The connection string returned here is what ModifyWebConfigFile writes into the services
        ' web.config.
        Dim connectionInfo As String = DataServicesFactory.GetSecurityDataservice().GetDatabaseConnectionInfo()
        ' This stays a bare file name unless the http download branch runs. That branch makes it a
        ' full path before it is passed to mage, which runs in other working folders.
        Dim certFile As String = "Tormevo.pfx"

        'Retrieve the release package and the signature file
        Try
            m_TormevoSourceReleasePath = GetTormevoReleaseSourcePath()
            If Not String.IsNullOrEmpty(m_TormevoSourceReleasePath) Then
                ' Downloads happen only for paths starting with "http". For any other non-empty
                ' path nothing is fetched, and m_CurrentVersionPath keeps whatever value it
                ' already had.
                If m_TormevoSourceReleasePath.ToLower().StartsWith("http") Then
                    Dim httpCheck As New Framework.Http.UrlValidation
                    If Not httpCheck.ValidateUrl(m_TormevoSourceReleasePath) Then
                        UpgradePrepStatus = "Failed"
                        VersioningMessageCollection.Add(m_SingleTab & "Tormevo source release path is not found!")
                        StopUpdater("Tormevo source release path is not found!", eStopUpdaterPriority.Immediate)
                        Exit Sub
                    End If

                    m_WebClient = New Net.WebClient()
                    VersioningMessageCollection.Add(m_SingleTab & "Copying Tormevo source files from state...")
                    ' The upgrade folder is deleted and recreated, so no files from an earlier run
                    ' stay next to the new zip.
                    m_CurrentVersionPath = CreateCurrentVersionPath()

                    Try
                        m_WebClient.DownloadFile(m_TormevoSourceReleasePath & "/" & zipFileName, Path.Combine(m_CurrentVersionPath, zipFileName))
                    Catch ex As Exception
                        UpgradePrepStatus = "Failed"
                        VersioningMessageCollection.Add(m_SingleTab & "Copying Tormevo source files from state failed!" & vbNewLine & vbNewLine & ex.Message)
                        StopUpdater("Copy Tormevo source files from state failed!", eStopUpdaterPriority.Immediate)
                        Exit Sub
                    End Try

                    VersioningMessageCollection.Add(m_SingleTab & "Copying Tormevo signature file from state...")
                    Try
                        m_WebClient.DownloadFile(m_TormevoSourceReleasePath & "/" & certFile, Path.Combine(m_CurrentVersionPath, certFile))
                    Catch ex As Exception
                        UpgradePrepStatus = "Failed"
                        VersioningMessageCollection.Add(m_SingleTab & "Copying Tormevo signature from state failed!" & vbNewLine & vbNewLine & ex.Message)
                        StopUpdater("Copy signature file from state failed!", eStopUpdaterPriority.Immediate)
                        Exit Sub
                    End Try

                    ' m_CurrentVerPath is the folder CreateCurrentVersionPath just returned, so
                    ' this is the full path of the downloaded certificate.
                    certFile = Path.Combine(m_CurrentVerPath, certFile)
                End If
            Else
                UpgradePrepStatus = "Failed"
                VersioningMessageCollection.Add(m_SingleTab & "Tormevo source release path is not found!")
                StopUpdater("Tormevo source release path is not found!", eStopUpdaterPriority.Immediate)
                Exit Sub
            End If

            IsIndeterminateProgress = False
            VersioningMessageCollection.Add(m_SingleTab & "Retrieving Tormevo upgrade files from state completed.")
        Catch ex As Exception
            VersioningMessageCollection.Add(m_SingleTab & "Failed to retrieve Tormevo source files from state!" & vbNewLine & vbNewLine & ex.Message)
            UpgradePrepStatus = "Failed"
            StopUpdater("Failed to retrieve Tormevo source files from state!" & vbNewLine & vbNewLine & ex.Message, eStopUpdaterPriority.Immediate)
            Exit Sub
        End Try

        'Locate the IIS web site
        Try
            CurrentTaskProgressLabel = "Stopping Tormevo IIS services..."
            CurrentTaskProgress = 0
            IsIndeterminateProgress = True
            VersioningMessageCollection.Add(m_SingleTab & "Stopping Tormevo IIS services...")
            CurrentTaskProgressLabel = "Stopping Tormevo IIS services..."
            ' The site is looked up through the local IIS configuration. The m_Site found here is
            ' reused in the final stage and by RollbackAll.
            m_ServerManager = New ServerManager()

            Try
                ' An error while reading the site list is only shown. m_Site then stays Nothing,
                ' and the next check raises the exception that reaches the outer handler.
                m_Site = m_ServerManager.Sites.FirstOrDefault(Function(s) s.Name = c_IIsSiteName)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "server sites not accessable")
            End Try

            If m_Site Is Nothing Then Throw New Exception("Web site not exists, name = Default Web Site")
        Catch ex As Exception
            VersioningMessageCollection.Add(m_SingleTab & "Failed to stop Tormevo IIS services!")
            UpgradePrepStatus = "Failed"
            MessageBox.Show(ex.Message, "Stop IIS error")
            StopUpdater("Failed to stop Tormevo IIS services!", eStopUpdaterPriority.Immediate)
            Exit Sub
        End Try

        VersioningMessageCollection.Add(m_SingleTab & "IIS Tormevo services stopped.")
        IsIndeterminateProgress = False

        'Back up the current hub files
        Try
            ' The backup folder is recreated empty, so copying the web root into it meets no
            ' existing files. A ProgressMax of 100 spreads the progress across the copy.
            m_CreateBackupVersionPath = CreateBackupVersionPath()
            CurrentTaskProgressLabel = "Backing up disconnected Tormevo files..."
            CurrentTaskProgress = 0
            VersioningMessageCollection.Add(m_SingleTab & "Backing up disconnected Tormevo files...")
            CopyFolderTree(c_TormevoLocalHubPath, m_CreateBackupVersionPath, 100)
        Catch ex As Exception
            VersioningMessageCollection.Add(m_SingleTab & "Backup of disconnected Tormevo files failed!")
            UpgradePrepStatus = "Failed"
            StopUpdater(m_SingleTab & "Backup of disconnected Tormevo files failed!" & vbNewLine & vbNewLine & ex.Message, eStopUpdaterPriority.Immediate)
            Exit Sub
        End Try

        VersioningMessageCollection.Add(m_SingleTab & "Backing up disconnected Tormevo files completed.")
        UpgradePrepStatus = "Success"
        UpgradeRunningStatus = "Running"
        CurrentTaskProgressLabel = "Updating Tormevo solution..."
        CurrentTaskProgress = 0
        VersioningMessageCollection.Add(m_SingleTab & "Updating Tormevo solution...")

        'Extract the release and customize it for this hub
        Try
            Dim zipPath As String = Path.Combine(m_CurrentVersionPath, zipFileName)
            ' Each entry is extracted under the web root with its path inside the zip, and files
            ' already there are overwritten without a prompt.
            Using zip As ZipFile = ZipFile.Read(zipPath)
                For Each entry As ZipEntry In zip
                    entry.Extract(c_TormevoLocalHubPath, ExtractExistingFileAction.OverwriteSilently)
                    VersioningMessageCollection.Add(m_SingleTab & "Extract File: " & entry.FileName)
                Next
            End Using

            Dim appFilesPath As String = String.Format("{0}\{1}{2}", c_TormevoLocalHubPath, "Application Files\Tormevo_", UpdatedVersion.Replace(".", "_"))
            VersioningMessageCollection.Add(m_SingleTab & "Customizing Application File ...")
            If Not ModifyAppConfigFile(appFilesPath) Then Throw New Exception("Customize app.config file failed")
            VersioningMessageCollection.Add(m_SingleTab & "Application Configuration file customized.")

            If Not ModifyWebConfigFile(Path.Combine(c_TormevoLocalHubPath, "TormevoServices"), connectionInfo) Then Throw New Exception("Customize web.config file failed")
            VersioningMessageCollection.Add(m_SingleTab & "web.config file customized.")

            ' Order matters here. The configs are edited while files still carry .deploy names.
            ' The suffixes are then stripped so mage sees the real file names, the application
            ' manifest is re-signed after the edits, the xbap is re-signed against that manifest,
            ' and finally the .deploy suffixes are put back.
            Dim xbapFile As String = "Tormevo.Clinic.View.xbap"
            Dim manifestFile As String = "Tormevo.Clinic.View.exe.manifest"
            RemoveDeployExtension(New DirectoryInfo(appFilesPath))
            UpdateManifest(manifestFile, certFile, appFilesPath)
            VersioningMessageCollection.Add(m_SingleTab & "Manifest updated")

            ' The manifest path is made relative to the web root because UpdateXbap runs mage with
            ' the web root as its working folder.
            manifestFile = String.Format("Application Files\Tormevo_{0}\{1}", UpdatedVersion.Replace(".", "_"), manifestFile)
            UpdateXbap(xbapFile, manifestFile, certFile, c_TormevoLocalHubPath)
            VersioningMessageCollection.Add(m_SingleTab & "Xbap file updated")
            RestoreDeployExtension(New DirectoryInfo(appFilesPath))
        Catch ex As Exception
            UpgradeRunningStatus = "Failed"
            VersioningMessageCollection.Add(m_SingleTab & "Updating Tormevo solution failed!" & vbNewLine & vbNewLine & ex.Message)
            StopUpdater("Updating Tormevo solution failed!", eStopUpdaterPriority.RollbackAll)
            Exit Sub
        End Try

        VersioningMessageCollection.Add(m_SingleTab & "Updating Tormevo solution completed.")
        UpgradeRunningStatus = "Success"
        UpgradeFinalizingStatus = "Running"

        'Clean up temporary files
        Try
            CurrentTaskProgress = 0
            CurrentTaskProgressLabel = "Cleaning up temporary files..."
            VersioningMessageCollection.Add(m_SingleTab & "Cleaning up temporary files...")
            ' Deletes the downloaded zip and certificate folder. The backup folder is removed
            ' separately below, so each deletion reports its own failure.
            CleanupTmpFolders(m_CurrentVersionPath, 50)
        Catch ex As Exception
            UpgradeFinalizingStatus = "Failed"
            VersioningMessageCollection.Add(m_SingleTab & "Cleanup of Tormevo solution failed!" & vbNewLine & vbNewLine & ex.Message)
            StopUpdater("Cleanup of Tormevo solution failed!", eStopUpdaterPriority.Immediate)
            Exit Sub
        End Try

        Try
            CleanupTmpFolders(m_CreateBackupVersionPath, 50)
        Catch ex As Exception
            UpgradeFinalizingStatus = "Failed"
            VersioningMessageCollection.Add(m_SingleTab & "Updating Tormevo solution failed!" & vbNewLine & vbNewLine & ex.Message)
            StopUpdater("Updating Tormevo solution failed!", eStopUpdaterPriority.Immediate)
            Exit Sub
        End Try

        VersioningMessageCollection.Add(m_SingleTab & "Clean up of temporary files complete.")

        'Start the web site and map the services application
        Try
            VersioningMessageCollection.Add(m_SingleTab & "Starting IIS Tormevo services...")
            CurrentTaskProgress = 0
            IsIndeterminateProgress = True
            CurrentTaskProgressLabel = "Starting Tormevo IIS services..."
            ' The site is started only if IIS reports it as Stopped. A site in any other state is
            ' left as it is.
            If m_Site.State = ObjectState.Stopped Then m_Site.Start()
            VersioningMessageCollection.Add(m_SingleTab & "IIS Tormevo services started.")

            ' The indexer returns Nothing when no application has this path, and that case leads
            ' to creating the application.
            Dim servicesApp As Microsoft.Web.Administration.Application = m_Site.Applications("/TormevoServices")
            Dim servicesPath As String = Path.Combine(c_TormevoLocalHubPath, "TormevoServices")
            If servicesApp Is Nothing Then
                servicesApp = m_Site.Applications.Add("TormevoServices", servicesPath)
                servicesApp.ApplicationPoolName = "TormevoServicesAppPool"
                m_ServerManager.CommitChanges()
                VersioningMessageCollection.Add(m_SingleTab & "TormevoServices Application Created")
            ElseIf servicesApp.VirtualDirectories(0).PhysicalPath <> servicesPath Then
                servicesApp.VirtualDirectories(0).PhysicalPath = servicesPath
                m_ServerManager.CommitChanges()
                VersioningMessageCollection.Add(m_SingleTab & "TormevoServices Mapped to " & servicesPath)
            End If
        Catch ex As Exception
            UpgradeFinalizingStatus = "Failed"
            VersioningMessageCollection.Add(m_SingleTab & "Failed to start Tormevo IIS services!")
            StopUpdater("Failed to start Tormevo IIS services!", eStopUpdaterPriority.Immediate)
            Exit Sub
        End Try

        IsIndeterminateProgress = False
        UpgradeFinalizingStatus = "Success"
        ' OnUpdateComplete ends the process when OK is pressed, so the lines after this call apply
        ' only if the process is still running.
        ShowMessageBox("Disconnected HUB successfully updated! Current application will exit and you need to restart", "Success", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnUpdateComplete, False)
        ButtonEnabled = True
        PostStatusMessage("Disconnected HUB succesfully updated!")
    End Sub
#End Region


#Region "IIs Maintenance functions"
    ''' <summary>
    ''' Recreates the backup folder and runs a compressed copy-only backup of the local database
    ''' through MsSqlDbBackup, using integrated security. Progress events feed CurrentTaskProgress.
    ''' It polls Running every half second, then waits another ten seconds before reporting 100. It
    ''' always returns True, so failures arrive only as exceptions.
    ''' </summary>
    Private Function BackupDatabase() As Boolean

        'Create folder whether its exists
        m_DBBackupPath = CreateDBBackupVersionPath()

        Dim backup As New MsSqlDbBackup(GetTestConnectionString(c_LocalDBName))
        AddHandler backup.BackupMessage, Sub(s As Object, e As MsSqlDbBackup.BackupMessageEventArgs)
                                         End Sub
        AddHandler backup.BackupProgress, Sub(s As Object, e As MsSqlDbBackup.BackupProgressEventArgs)
                                              CurrentTaskProgress = e.Percentage
                                          End Sub
        ' RestoreDatabase builds the same file path from m_DBBackupPath, so these two methods have
        ' to stay in step.
        backup.BackupFileName = m_DBBackupPath & "\Tormevo_Versioning_Bkup.bak"
        backup.Compression = True
        backup.CopyOnly = True
        backup.BeginBackup()
        While backup.Running
            Threading.Thread.Sleep(500)
        End While

        'Wait for file to be written to disk
        Threading.Thread.Sleep(10000)

        'go to 100%
        CurrentTaskProgress = 100

        Return True
    End Function


    ''' <summary>
    ''' Repeats BackupDatabase's MsSqlDbBackup sequence against the same .bak path, without the
    ''' compression or copy-only settings. If m_DBBackupPath was never set, the path becomes
    ''' "\Tormevo_Versioning_Bkup.bak".
    ''' </summary>
    Private Function RestoreDatabase() As Boolean

        Dim backup As New MsSqlDbBackup(GetTestConnectionString(c_LocalDBName))
        AddHandler backup.BackupMessage, Sub(s As Object, e As MsSqlDbBackup.BackupMessageEventArgs)
                                         End Sub
        AddHandler backup.BackupProgress, Sub(s As Object, e As MsSqlDbBackup.BackupProgressEventArgs)
                                              CurrentTaskProgress = e.Percentage
                                          End Sub
        backup.BackupFileName = m_DBBackupPath & "\Tormevo_Versioning_Bkup.bak"
        backup.BeginBackup()
        While backup.Running
            Threading.Thread.Sleep(500)
        End While

        'Wait for file to be written to disk
        Threading.Thread.Sleep(10000)

        'go to 100%
        CurrentTaskProgress = 100

        Return True
    End Function

    ''' <summary>
    ''' Stores InvokeIIsSite's result in m_IIsStateSuccess but always returns True. Exceptions from
    ''' the WMI call are not caught here and reach the caller.
    ''' </summary>
    Private Function IIsMaintenance(IIsState As eStatesIIs) As Boolean
        m_IIsStateSuccess = Me.InvokeIIsSite(IIsState)

        Return True
    End Function

    ''' <summary>
    ''' The outcome is kept in m_SqlScriptSuccess. No return value is assigned, so the function
    ''' itself yields the Boolean default, False.
    ''' </summary>
    Private Function ExecuteSqlScriptSMO(SqlScriptLocation As String) As Boolean
        'Currently updates given the SQL file in question
        m_SqlScriptSuccess = ExecuteSQLScriptFiles(SqlScriptLocation)
    End Function
#End Region

#Region " Database Helper Functions "
    ''' <summary>
    ''' Builds a Windows-authentication connection string for the local server. For server
    ''' "HUB01\SQL" and Tormevo_Dev, it sets Data Source, Initial Catalog, Integrated Security=True
    ''' and Persist Security Info=True.
    ''' </summary>
    Private Function GetTestConnectionString(database As String) As String
        Dim csb As New SqlClient.SqlConnectionStringBuilder
        csb.DataSource = m_LocalDBServer
        csb.InitialCatalog = database
        csb.IntegratedSecurity = True
        csb.PersistSecurityInfo = True
        Return csb.ConnectionString
    End Function

    Private Function GetTormevoReleaseSourcePath() As String
        Dim VersioningDataService As IVersioningDataService = DataServicesFactory.GetVersioningDataservice
        Return VersioningDataService.GetTormevoReleaseSourcePath
    End Function

    Private Function GetScriptFiles() As Dictionary(Of Int32, String())
        Dim VersioningDataService As IVersioningDataService = DataServicesFactory.GetVersioningDataservice
        Return VersioningDataService.GetStateDatabaseSqlScripts
    End Function

#End Region

#Region "Logging"
    ''' <summary>
    ''' Only OK ends the process, with exit code 0. Any other result leaves the application running.
    ''' </summary>
    Private Sub OnUpdateComplete(e As MessageBoxButtonPressedEventArgs)
        If (e.Result = MessageBoxResult.Ok) Then
            Environment.Exit(0)
        Else

        End If
    End Sub

    ''' <summary>
    ''' The upgrade button is re-enabled only when the error box is closed with Close.
    ''' </summary>
    Private Sub OnStopUpdaterClicked(e As MessageBoxButtonPressedEventArgs)
        If (e.Result = MessageBoxResult.Close) Then
            ButtonEnabled = True
        Else

        End If
    End Sub
#End Region

#Region "Routine Helper Functions"

    ''' <summary>
    ''' Shows the rollback stage as running. StopUpdater sets it to "Success" after the rollback
    ''' method returns.
    ''' </summary>
    Private Sub UpgradeErrorBindingVM()
        UpgradeError = True
        UpgradeErrorStatus = "Running"
        UpgradeErrorName = "Rolling back disconnected upgrade..."
        UpgradeErrorImageVisible = True
    End Sub

    ''' <summary>
    ''' Each HasFlag branch runs on its own, so one priority can trigger several rollbacks and
    ''' several error boxes. Immediate (2) matches only the Immediate branch. RollbackDatabase (4)
    ''' matches only its own branch. RollbackAll (8) matches only its own branch. RollbackTormevo
    ''' (6) matches the Tormevo branch, the database branch (since 6 contains 4) and the Immediate
    ''' branch (since 6 contains 2).
    ''' </summary>
    Private Sub StopUpdater(StopReason As String, StopPriority As [Enum])
        If StopPriority.HasFlag(eStopUpdaterPriority.RollbackTormevo) Then
            m_VersioningMessageCollection.Add("Rollback of disconnected upgrade starting...")
            UpgradeErrorBindingVM()
            Me.RollbackTormevo()
            m_VersioningMessageCollection.Add("Rollback of disconnected upgrade completed.")
            Me.UpgradeErrorStatus = "Success"
            ShowMessageBox(StopReason, "Error", MessageBoxButton.Close, MessageBoxImage.Error, AddressOf OnStopUpdaterClicked, False)
        End If

        If StopPriority.HasFlag(eStopUpdaterPriority.RollbackDatabase) Then
            m_VersioningMessageCollection.Add("Rollback of disconnected upgrade starting...")
            UpgradeErrorBindingVM()
            Me.RollbackDatabase()
            m_VersioningMessageCollection.Add("Rollback of disconnected upgrade completed.")
            Me.UpgradeErrorStatus = "Success"
            ShowMessageBox(StopReason, "Error", MessageBoxButton.Close, MessageBoxImage.Error, AddressOf OnStopUpdaterClicked, False)
        End If

        If StopPriority.HasFlag(eStopUpdaterPriority.RollbackAll) Then
            m_VersioningMessageCollection.Add("Rollback of disconnected upgrade starting...")
            UpgradeErrorBindingVM()
            Me.RollbackAll()
            m_VersioningMessageCollection.Add("Rollback of disconnected upgrade completed.")
            Me.UpgradeErrorStatus = "Success"
            ShowMessageBox(StopReason, "Error", MessageBoxButton.Close, MessageBoxImage.Error, AddressOf OnStopUpdaterClicked, False)
        End If

        If StopPriority.HasFlag(eStopUpdaterPriority.Immediate) Then
            Me.RollbackImmediate()
            ShowMessageBox(StopReason, "Error", MessageBoxButton.Close, MessageBoxImage.Error, AddressOf OnStopUpdaterClicked, False)
        End If
    End Sub

    ''' <summary>
    ''' Returns to the login screen by publishing a navigation event that carries a new LoginVM.
    ''' </summary>
    Private Sub OnCloseCommand(Param As Object)
        Dim navigateEvent As Events.NavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigateEvent)()
        Dim payload As New NavigationPayload

        payload.Destination = "LoginView"
        payload.DataContext = New LoginVM
        navigateEvent.Publish(payload)
    End Sub

    ''' <summary>
    ''' Only tries to start the site through the WMI path. No files or data are restored. A failure
    ''' is logged, not rethrown, so StopUpdater still shows its error box.
    ''' </summary>
    Private Sub RollbackImmediate()
        CurrentTaskProgressLabel = "Starting IIS Tormevo services..."
        CurrentTaskProgress = 0
        IsIndeterminateProgress = True
        Try
            m_VersioningMessageCollection.Add(m_SingleTab & "Starting IIS Tormevo services...")
            IsIndeterminateProgress = True
            CurrentTaskProgressLabel = "Starting Tormevo IIS services..."
            Me.IIsMaintenance(VersioningMain.eStatesIIs.Start)
            m_VersioningMessageCollection.Add(m_SingleTab & "IIS Tormevo services started.")
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to start Tormevo IIS services!")

        End Try
        IsIndeterminateProgress = False
    End Sub
#Region "Rollback of First Stage of Upgrade"
    ''' <summary>
    ''' Calls RestoreDatabase and logs any exception instead of rethrowing, so the rollback that
    ''' called it continues. A failure also marks the prep stage as Failed.
    ''' </summary>
    Private Sub RollbackDatabase()
        Try
            m_VersioningMessageCollection.Add(m_SingleTab & "Tormevo database restore started...")
            CurrentTaskProgressLabel = "Tormevo database restore started..."
            Me.RestoreDatabase()
        Catch ex As Exception
            UpgradePrepStatus = "Failed"
            m_VersioningMessageCollection.Add(m_SingleTab & "Tormevo database restore failed!" & vbNewLine & vbNewLine & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Undoes the extraction stage. It deletes the download folder, runs the database restore,
    ''' copies the web root backup back, deletes the backup folder, and starts the site. Each step
    ''' has its own Try, so one failure does not stop the rest. The copy back has to run before the
    ''' backup folder is deleted.
    ''' </summary>
    Private Sub RollbackAll()
        'Cleanup temp
        Try
            CurrentTaskProgress = 0
            CurrentTaskProgressLabel = "Cleaning up temporary files..."
            m_VersioningMessageCollection.Add(m_SingleTab & "Cleaning up temporary files...")
            Me.CleanupTmpFolders(m_CurrentVersionPath, 50)
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to clean up temporary files!" & vbNewLine & vbNewLine & ex.Message)
        End Try

        Me.RollbackDatabase()


        Try
            CurrentTaskProgressLabel = "Restoring disconnected Tormevo files..."
            CurrentTaskProgress = 0
            m_VersioningMessageCollection.Add(m_SingleTab & "Restoring disconnected Tormevo files...")
            CopyFolderTree(m_CreateBackupVersionPath, c_TormevoLocalHubPath, 100)
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Restoring disconnected Tormevo files failed!")
        End Try

        Try
            m_VersioningMessageCollection.Add(m_SingleTab & "Cleaning up temporary files...")
            Me.CleanupTmpFolders(m_CreateBackupVersionPath, 50)
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to clean up temporary files!" & vbNewLine & vbNewLine & ex.Message)
        End Try
        m_VersioningMessageCollection.Add(m_SingleTab & "Clean up of temporary files complete.")

        'Start IIs Services
        Try
            m_VersioningMessageCollection.Add(m_SingleTab & "Starting IIS Tormevo services...")
            CurrentTaskProgress = 0
            IsIndeterminateProgress = True
            CurrentTaskProgressLabel = "Starting Tormevo IIS services..."
            ' The site is started directly through the ServerManager object. If m_Site was never
            ' found, the resulting exception is caught and only logged.
            m_Site.Start()
            m_VersioningMessageCollection.Add(m_SingleTab & "IIS Tormevo services started.")
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to start Tormevo IIS services!")
        End Try
        IsIndeterminateProgress = False
    End Sub

#Region "Rollback of Second Stage of Upgrade"
    ''' <summary>
    ''' Same sequence as RollbackAll without the database restore. It starts the site through the
    ''' WMI helper instead of m_Site.
    ''' </summary>
    Private Sub RollbackTormevo()
        'CLean up temp
        Try
            CurrentTaskProgress = 0
            CurrentTaskProgressLabel = "Cleaning up temporary files..."
            m_VersioningMessageCollection.Add(m_SingleTab & "Cleaning up temporary files...")
            Me.CleanupTmpFolders(m_CurrentVersionPath, 50)
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to clean up temporary files!" & vbNewLine & vbNewLine & ex.Message)
        End Try

        'Restoring deleted files to solution from the backup path, before it is deleted
        Try
            CurrentTaskProgressLabel = "Restoring disconnected Tormevo files..."
            CurrentTaskProgress = 0
            m_VersioningMessageCollection.Add(m_SingleTab & "Restoring disconnected Tormevo files...")
            CopyFolderTree(m_CreateBackupVersionPath, c_TormevoLocalHubPath, 100)
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Restoring disconnected Tormevo files failed!")
        End Try

        Try
            m_VersioningMessageCollection.Add(m_SingleTab & "Cleaning up temporary files...")
            Me.CleanupTmpFolders(m_CreateBackupVersionPath, 50)
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to clean up temporary files!" & vbNewLine & vbNewLine & ex.Message)
        End Try
        m_VersioningMessageCollection.Add(m_SingleTab & "Clean up of temporary files complete.")

        'Start IIs Services
        Try
            m_VersioningMessageCollection.Add(m_SingleTab & "Starting IIS Tormevo services...")
            CurrentTaskProgress = 0
            IsIndeterminateProgress = True
            CurrentTaskProgressLabel = "Starting Tormevo IIS services..."
            Me.IIsMaintenance(VersioningMain.eStatesIIs.Start)
            m_VersioningMessageCollection.Add(m_SingleTab & "IIS Tormevo services started.")
        Catch ex As Exception
            m_VersioningMessageCollection.Add(m_SingleTab & "Failed to start Tormevo IIS services!")
        End Try
        IsIndeterminateProgress = False
    End Sub


#End Region
#End Region

#Region "Admin Home Page Navigating"
    'close
    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand bound to OnCloseCommand.
            Return New RelayCommand(AddressOf OnCloseCommand)
        End Get
    End Property

#End Region

#Region "IIs Maintenance Helper Functions"
    ''' <summary>
    ''' Lists the IIS sites through the ADSI provider on m_IIsHostName. It returns the Name of the
    ''' first IIsWebServer entry whose ServerComment matches SiteName, ignoring case, or Nothing
    ''' when none matches. InvokeIIsSite uses that Name to build its WMI query.
    ''' </summary>
    Public Function GetSiteByName(SiteName As String) As String
        Dim Site As System.DirectoryServices.DirectoryEntry = GetDirectoryEntry("IIS://" & m_IIsHostName & "/W3SVC")
        For Each SiteEntry As System.DirectoryServices.DirectoryEntry In Site.Children
            If SiteEntry.SchemaClassName = "IIsWebServer" Then
                If SiteEntry.Properties("ServerComment").Value.ToString.Equals(SiteName, StringComparison.OrdinalIgnoreCase) Then
                    Return SiteEntry.Name
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Function GetDirectoryEntry(Path As String) As System.DirectoryServices.DirectoryEntry
        Return New System.DirectoryServices.DirectoryEntry(Path)
    End Function

    ''' <summary>
    ''' Resolves the site identifier, connects with impersonation to the IIS WMI namespace on
    ''' m_IIsHostName, and calls the method named after State on each IIsWebServer named "W3SVC/"
    ''' plus the identifier. Progress moves through 0, 25, 50, 75 and 100. If no site was found, the
    ''' query matches nothing, no method is called, and True is still returned.
    ''' </summary>
    Public Function InvokeIIsSite(State As eStatesIIs) As Boolean
        CurrentTaskProgress = 0
        m_SiteIdName = Me.GetSiteByName(c_IIsSiteName)
        CurrentTaskProgress = 25
        Dim options As New ConnectionOptions
        options.Impersonation = System.Management.ImpersonationLevel.Impersonate
        Dim scope As New ManagementScope("\\" & m_IIsHostName & "\root\microsoftiisv2", options)
        scope.Connect()
        CurrentTaskProgress = 50
        Dim query As New SelectQuery("Select * From IIsWebServer Where Name = 'W3SVC/" & m_SiteIdName & "'")
        CurrentTaskProgress = 75
        Using searcher As New ManagementObjectSearcher(scope, query) ' IIsWebServer
            For Each mgmtObj As ManagementObject In searcher.Get()
                mgmtObj.InvokeMethod(State.ToString, Nothing)
            Next
        End Using
        CurrentTaskProgress = 100
        Return True
    End Function

    ''' <summary>
    ''' Deletes the database backup folder with all its contents if it exists, recreates it, and
    ''' adds a Modify allow rule for the built-in Users group before returning its path. Any earlier
    ''' backup file in it is lost.
    ''' </summary>
    Public Function CreateDBBackupVersionPath() As String
        Dim userSid As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)

        If (Directory.Exists(m_DBBackUpDirPath)) Then
            Directory.Delete(m_DBBackUpDirPath, True)
        End If

        Dim dir As DirectoryInfo = Directory.CreateDirectory(m_DBBackUpDirPath)
        Dim dirSecurity As System.Security.AccessControl.DirectorySecurity = dir.GetAccessControl()
        Dim Access As New System.Security.AccessControl.FileSystemAccessRule(userSid, System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.AccessControlType.Allow)

        'Update Permissions
        dirSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Add, Access, m_Modified)

        'Apply Application Path Permissions
        dir.SetAccessControl(dirSecurity)

        Return m_DBBackUpDirPath
    End Function

    ''' <summary>
    ''' Deletes and recreates the web root backup folder and grants the built-in Users group Modify
    ''' access. UpdateHubVersion relies on it being empty before the copy.
    ''' </summary>
    Public Function CreateBackupVersionPath() As String
        Dim userSid As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)

        If (Directory.Exists(m_BackUpDirPath)) Then
            Directory.Delete(m_BackUpDirPath, True)
        End If

        Dim dir As DirectoryInfo = Directory.CreateDirectory(m_BackUpDirPath)
        Dim dirSecurity As System.Security.AccessControl.DirectorySecurity = dir.GetAccessControl()
        Dim Access As New System.Security.AccessControl.FileSystemAccessRule(userSid, System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.AccessControlType.Allow)

        'Update Permissions
        dirSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Add, Access, m_Modified)

        'Apply Application Path Permissions
        dir.SetAccessControl(dirSecurity)

        Return m_BackUpDirPath
    End Function

    ''' <summary>
    ''' Deletes and recreates the download folder and grants the built-in Users group Modify access.
    ''' It returns m_CurrentVerPath, which later code also uses directly for the certificate path.
    ''' </summary>
    Public Function CreateCurrentVersionPath() As String
        Dim userSid As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)

        If (Directory.Exists(m_CurrentVerPath)) Then
            Directory.Delete(m_CurrentVerPath, True)
        End If

        Dim dir As DirectoryInfo = Directory.CreateDirectory(m_CurrentVerPath)
        Dim dirSecurity As System.Security.AccessControl.DirectorySecurity = dir.GetAccessControl()
        Dim Access As New System.Security.AccessControl.FileSystemAccessRule(userSid, System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.AccessControlType.Allow)

        'Update Permissions
        dirSecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Add, Access, m_Modified)

        'Apply permissions
        dir.SetAccessControl(dirSecurity)

        Return m_CurrentVerPath
    End Function

    ''' <summary>
    ''' Returns the application's base directory and also writes it to the console.
    ''' </summary>
    Public Function GetCurrentBinFilesPath() As String
        m_ExecutingPath = Global.System.AppDomain.CurrentDomain.BaseDirectory
        Console.WriteLine(m_ExecutingPath)
        Return m_ExecutingPath
    End Function

    ''' <summary>
    ''' Copies only the top-level files of the application's base directory into the backup folder,
    ''' overwriting existing copies. Subfolders are not copied, and the backup folder must already
    ''' exist.
    ''' </summary>
    Public Function CopyBackUpCurrentVersionRoaming() As Boolean
        '==============
        ' For later
        '==============
        Dim DirInfo As New DirectoryInfo(GetCurrentBinFilesPath())

        Dim Files = DirInfo.GetFiles

        'Copy current local Bin files to the backup local directory
        'VERY Important to copy to local directory ONLY so no accidents...
        For Each fileInfo As FileInfo In Files
            IO.File.Copy(fileInfo.FullName, m_BackUpDirPath & "\" & fileInfo.Name, True)
        Next
        Return True
    End Function


    ''' <summary>
    ''' Copies without progress tracking. No return value is assigned, so the result is always
    ''' False.
    ''' </summary>
    Public Function CopyNewVersionRoaming(CurrentVersionPath As String) As Boolean
        CopyFolderTree(CurrentVersionPath, c_TormevoLocalHubPath)
    End Function
#End Region

#Region "SQL Scripts Execute NonQuery DML statements"

    ''' <summary>
    ''' Gets the script text either from a file, when ReadFromDisk is True, or from the argument
    ''' itself, keeps it in m_SqlScriptString, connects to the local server instance through SMO,
    ''' and runs it against Tormevo_Dev. Errors from reading, connecting or executing are not caught
    ''' here.
    ''' </summary>
    Public Sub SqlScriptExecuteNonQuery(SqlScript As String, ReadFromDisk As Boolean)

        Dim sqlServer As New Microsoft.SqlServer.Management.Smo.Server()

        If (ReadFromDisk) Then
            'Reading SqlScript from disk
            Using sourceStream As FileStream = New FileStream(SqlScript, FileMode.Open, FileAccess.Read)
                Using bufStream As BufferedStream = New BufferedStream(sourceStream)
                    Using reader As StreamReader = New StreamReader(bufStream)
                        m_SqlScriptString = reader.ReadToEnd
                    End Using
                End Using
            End Using
        End If

        If Not (ReadFromDisk) Then
            'reading SqlScript from string
            m_SqlScriptString = SqlScript
        End If
        'Executing SqlScript from string
        sqlServer.ConnectionContext.ServerInstance = m_LocalDBServer
        sqlServer.ConnectionContext.Connect()
        Dim sqlDB As New Microsoft.SqlServer.Management.Smo.Database(sqlServer, c_LocalDBName)

        sqlDB.ExecuteNonQuery(m_SqlScriptString)
    End Sub

    ''' <summary>
    ''' Runs every file in the folder, top level only, in the order GetFiles returns them. That
    ''' order is not guaranteed to be sorted, so scripts that depend on each other need another
    ''' ordering. The first failing script throws and stops the loop.
    ''' </summary>
    Public Function ExecuteSQLScriptFiles(SqlScriptFilePath As String) As Boolean
        Dim DirInfo As New DirectoryInfo(SqlScriptFilePath)

        Dim Files = DirInfo.GetFiles

        For Each fileInfo As FileInfo In Files
            Me.SqlScriptExecuteNonQuery(SqlScriptFilePath & "\" & fileInfo.Name, True)
        Next
        Return True
    End Function

#End Region

#Region "File System Helper Functions"
    ''' <summary>
    ''' Recursive delete of the folder. No return value is assigned, so the result is False.
    ''' </summary>
    Private Function DeleteFolderTreeDir(SourceFolder As String) As Boolean
        Directory.Delete(SourceFolder, True)
    End Function

    ''' <summary>
    ''' With a progress budget, the budget is split evenly among the subfolders before recursing,
    ''' and this folder's files each add their share. For example, ProgressMax 50 with 2 subfolders
    ''' and 4 files gives each subfolder 25, and each root file adds 25/4 = 6.25. Subfolders are
    ''' emptied before this folder's files. Only files are deleted, so empty folders remain for
    ''' DeleteFolderTreeDir.
    ''' </summary>
    Private Function DeleteFolderTreeFiles(SourceFolder As String, Optional ProgressMax As Double = 0) As Boolean

        Dim SourceFiles As String() = Directory.GetFiles(SourceFolder)

        If ProgressMax > 0 Then
            'Call Progress Report Functions if present

            'Get amount of files from root folder
            Dim rootFiles As Double = SourceFiles.Length
            'Get folders list
            Dim rootFolders As String() = Directory.GetDirectories(SourceFolder)
            'Get folder total and use if
            Dim folderCount As Double = rootFolders.Length
            If folderCount > 0 Then
                ProgressMax = ProgressMax / folderCount
            End If
            ' With no files, this division yields infinity in Double arithmetic. The file loop
            ' then does not run, so the value is never added.
            Dim FilePercent As Double = ProgressMax / rootFiles

            'RECURSE first to remove ALL subfolders
            For Each SubFolder As String In rootFolders
                'First recurse folders
                Dim SubFolderName As String = Path.GetFileName(SubFolder)
                DeleteFolderTreeFiles(SubFolder, ProgressMax)
            Next

            'Files grabbed AFTER folder delete
            For Each SourceFile As String In SourceFiles
                'Up the progress counter
                CurrentTaskProgress = CurrentTaskProgress + FilePercent
                'Now delete files as directories are unwound
                Dim FileName As String = Path.GetFileName(SourceFile)
                IO.File.Delete(SourceFile)
                m_VersioningMessageCollection.Add(m_DoubleTab & SourceFile)
                Dim files = Directory.GetFiles(SourceFolder)
            Next
        Else

            For Each SourceFile As String In SourceFiles
                'Now delete files as directories are unwound
                Dim FileName As String = Path.GetFileName(SourceFile)
                IO.File.Delete(SourceFile)
                m_VersioningMessageCollection.Add(m_DoubleTab & SourceFile)
                Dim files = Directory.GetFiles(SourceFolder)
            Next

            'Now cycle through folders
            Dim SourceFolders As String() = Directory.GetDirectories(SourceFolder)
            For Each SourceSubfolder As String In SourceFolders
                Dim SubFolderName As String = Path.GetFileName(SourceSubfolder)
                DeleteFolderTreeFiles(SourceSubfolder, ProgressMax)
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Creates the destination if needed and copies files and subfolders recursively. The progress
    ''' budget is split the same way as in DeleteFolderTreeFiles; for example, 100 across 3
    ''' subfolders gives 33.33 each, and with 6 root files each adds 5.56. File.Copy is called
    ''' without overwrite, so any file already present at the destination throws.
    ''' </summary>
    Private Function CopyFolderTree(SourceFolder As String,
                       DestFolder As String,
                       Optional ProgressMax As Double = 0) As Boolean
        If Not Directory.Exists(DestFolder) Then _
            Directory.CreateDirectory(DestFolder)

        Dim SourceFiles As String() = Directory.GetFiles(SourceFolder)

        If ProgressMax > 0 Then
            'Call Progress Report Functions if present

            'Get amount of files from root folder
            Dim rootFiles As Double = SourceFiles.Length
            'Get folders list
            Dim rootFolders As String() = Directory.GetDirectories(SourceFolder)
            'Get folder total and use if
            Dim folderCount As Double = rootFolders.Length
            If folderCount > 0 Then
                ProgressMax = ProgressMax / folderCount
            End If
            Dim FilePercent As Double = ProgressMax / rootFiles

            'RECURSE first to create ALL subfolders
            For Each SubFolder As String In rootFolders
                'First create folders
                Dim SubFolderName As String = Path.GetFileName(SubFolder)
                Dim DestSubFolder As String = Path.Combine(DestFolder, SubFolderName)
                CopyFolderTree(SubFolder, DestSubFolder, ProgressMax)
            Next

            For Each SourceFile As String In SourceFiles
                'Up the progress counter
                CurrentTaskProgress = CurrentTaskProgress + FilePercent
                'Copy all new solution files to current solution files
                Dim FileName As String = Path.GetFileName(SourceFile)
                Dim DestFile As String = Path.Combine(DestFolder, FileName)
                IO.File.Copy(SourceFile, DestFile)
                m_VersioningMessageCollection.Add(m_DoubleTab & SourceFile)
            Next

        Else
            'Copy all new solution files to current solution files
            For Each SourceFile As String In SourceFiles
                Dim FileName As String = Path.GetFileName(SourceFile)
                Dim DestFile As String = Path.Combine(DestFolder, FileName)
                IO.File.Copy(SourceFile, DestFile)
                m_VersioningMessageCollection.Add(m_DoubleTab & SourceFile)
            Next

            'Now cycle through folders
            Dim SourceFolders As String() = Directory.GetDirectories(SourceFolder)
            For Each SourceSubfolder As String In SourceFolders
                Dim SubFolderName As String = Path.GetFileName(SourceSubfolder)
                Dim DestSubFolder As String = Path.Combine(DestFolder, SubFolderName)
                CopyFolderTree(SourceSubfolder, DestSubFolder)
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Deletes the files first, so per-file progress and messages are reported, then removes the
    ''' remaining folder tree. A missing folder throws from GetFiles.
    ''' </summary>
    Private Function CleanupTmpFolders(SourceFolder As String, ProgressMax As Double) As Boolean
        DeleteFolderTreeFiles(SourceFolder, ProgressMax)
        DeleteFolderTreeDir(SourceFolder)
        Return True
    End Function

#End Region

#Region "Download files from solution release"
    ''' <summary>
    ''' Downloads a listing page and takes every double-quoted string in it as a path on the same
    ''' scheme and host. Paths that contain both "." and VersionNumber, and that pass URL
    ''' validation, are downloaded into DestinationPath under their last path segment. A quoted
    ''' string without "." calls StopUpdater but the loop continues. m_WebClient must already exist,
    ''' and it is disposed at the end.
    ''' </summary>
    Private Function DownloadURLFiles(SourceURI As String, DestinationPath As String, VersionNumber As String) As Boolean

        Dim Uri = SourceURI
        Dim RootUri As String
        Dim pageData As String = m_WebClient.DownloadString(Uri)
        Dim pageURIs As New System.Collections.Specialized.StringCollection

        Dim grabUri As New Uri(SourceURI)

        'To build with HTTPS use below setting
        If grabUri.AbsoluteUri.ToLower.StartsWith("https:") Then
            RootUri = "https://" & grabUri.Host
        Else
            'If existing Auth does not have HTTPS enabled use default HTTP below.
            RootUri = "http://" & grabUri.Host
        End If

        ' The capture group holds the text between the quotes, so attribute values and any other
        ' quoted text in the page all become candidates.
        For Each match As Match In Regex.Matches(pageData, """([^""]*)""")
            pageURIs.Add(match.Result("$1"))
        Next
        Dim pageURISCount As Int32 = pageURIs.Count

        'Run validation on source to keep it from dying
        For indInt As Int32 = 1 To pageURISCount

            Dim httpCheck As New Framework.Http.UrlValidation
            Me.m_UrlValidation = httpCheck.ValidateUrl(RootUri & pageURIs.Item(indInt - 1))

            If (pageURIs.Item(indInt - 1)).Contains(".") Then

                If pageURIs.Item(indInt - 1).Contains(VersionNumber) Then 'only release files of the requested version
                    If Me.m_UrlValidation Then
                        'Parse the HREF pulled from HTTP for file name from the path
                        Dim destFileName As String = Mid(pageURIs.Item(indInt - 1), InStrRev(pageURIs.Item(indInt - 1), "/") + 1)
                        m_VersioningMessageCollection.Add(m_DoubleTab & RootUri & pageURIs.Item(indInt - 1))

                        'Sends File to temp path location
                        m_WebClient.DownloadFile(RootUri & pageURIs.Item(indInt - 1), DestinationPath & "\" & destFileName)
                    End If
                End If

            Else

                'Bad path
                Me.UpgradePrepStatus = "Failed"
                VersioningMessageCollection.Add(m_SingleTab & "Tormevo source release path is not found!")
                StopUpdater("Tormevo source release path is not found!", eStopUpdaterPriority.Immediate)
            End If

        Next
        m_WebClient.Dispose()
        Return True
    End Function
#End Region

#Region "Update Tormevo Release"
    ''' <summary>
    ''' A bare file name, so mage is located by the operating system's process search rules unless
    ''' this is set to a full path.
    ''' </summary>
    Public Property MageLocation() As String = "mage.exe"


    ''' <summary>
    ''' Runs mage to update and re-sign the manifest with the certificate, with workingDir as the
    ''' current folder, and waits for it to exit. The exit code and the redirected output are not
    ''' examined, so only a failure to start the process raises an exception here.
    ''' </summary>
    Private Sub UpdateManifest(manifest As String, certFile As String, workingDir As String)
        Dim startInfo = New ProcessStartInfo
        startInfo.FileName = MageLocation
        startInfo.WorkingDirectory = workingDir
        startInfo.Arguments = String.Format("-Update ""{0}"" -CertFile ""{1}""", manifest, certFile)
        startInfo.RedirectStandardOutput = True
        startInfo.UseShellExecute = False
        startInfo.CreateNoWindow = True

        Dim mageProcess = Process.Start(startInfo)
        Dim outputReader As StreamReader = mageProcess.StandardOutput
        mageProcess.WaitForExit()
    End Sub

    ''' <summary>
    ''' Runs mage to update and re-sign the xbap so it references the given application manifest
    ''' path, which is relative to workingDir, and waits for exit. As in UpdateManifest, the exit
    ''' code is not examined.
    ''' </summary>
    Private Sub UpdateXbap(xbapFile As String, manifest As String, certFile As String, workingDir As String)
        Dim startInfo = New ProcessStartInfo
        startInfo.FileName = MageLocation
        startInfo.WorkingDirectory = workingDir
        startInfo.Arguments = String.Format("-Update ""{0}"" -AppManifest ""{1}"" -CertFile ""{2}""", xbapFile, manifest, certFile)
        startInfo.RedirectStandardOutput = True
        startInfo.UseShellExecute = False
        startInfo.CreateNoWindow = True

        Dim mageProcess = Process.Start(startInfo)
        Dim outputReader As StreamReader = mageProcess.StandardOutput
        mageProcess.WaitForExit()
    End Sub

#End Region

End Class
