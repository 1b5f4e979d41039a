Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Watches for a new release while the program runs: every UpdateCheckMinutes minutes (setting,
''' 30 when not set) it asks the versioning service for the state application version and, once it
''' differs from the running version, tells the user through the status message that the program
''' must be restarted to update. Started once by the Shell.
''' </summary>
Public NotInheritable Class Updater

    Private Shared m_Timer As System.Threading.Timer
    Private Shared ReadOnly m_SyncLock As New Object

    Private Sub New()
    End Sub

    ''' <summary>The state application version last reported by the server; Nothing before the first check.</summary>
    Public Shared Property StateApplicationVersion As String

    ''' <summary>True once the server reports a version other than the running one.</summary>
    Public Shared ReadOnly Property UpdateAvailable As Boolean
        Get
            Return Not String.IsNullOrEmpty(StateApplicationVersion) AndAlso StateApplicationVersion <> RunningVersion
        End Get
    End Property

    Public Shared ReadOnly Property RunningVersion As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property

    ''' <summary>Starts the periodic check; a second call leaves the running check as it is.</summary>
    Public Shared Sub Start()
        SyncLock m_SyncLock
            If m_Timer IsNot Nothing Then Return
            Dim minutes As Integer
            If Not Integer.TryParse(System.Configuration.ConfigurationManager.AppSettings("UpdateCheckMinutes"), minutes) OrElse minutes <= 0 Then minutes = 30
            m_Timer = New System.Threading.Timer(AddressOf Check, Nothing, TimeSpan.FromMinutes(minutes), TimeSpan.FromMinutes(minutes))
        End SyncLock
    End Sub

    Public Shared Sub [Stop]()
        SyncLock m_SyncLock
            If m_Timer IsNot Nothing Then m_Timer.Dispose()
            m_Timer = Nothing
        End SyncLock
    End Sub

    Private Shared Sub Check(State As Object)
        Dim wasAvailable As Boolean = UpdateAvailable
        Try
            StateApplicationVersion = DataServicesFactory.GetVersioningDataservice().GetStateApplicationVersion()
        Catch ex As Exception
            ' The server can't be reached now (offline); the next check asks again.
            Return
        End Try
        If UpdateAvailable AndAlso Not wasAvailable Then
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(New StatusMessageEventArgs("Version " & StateApplicationVersion & " is available. Please restart the application to update.", StatusMessageTypeEnum.Informational))
        End If
    End Sub

End Class
