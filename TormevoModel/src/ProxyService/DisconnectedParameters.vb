Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Where the client stands: online with the state server, or offline with the offline server
    ''' (hub) it is configured to use. Read from the settings by GetOfflineInfo at start-up.
    ''' </summary>
    Public NotInheritable Class DisconnectedParameters

        Private Sub New()
        End Sub

        Private Shared m_Online As Boolean = True

        ''' <summary>
        ''' True while the client works with the state server. A change drops the open data-service
        ''' connections, so the next call goes to the server now in use.
        ''' </summary>
        Public Shared Property Online As Boolean
            Get
                Return m_Online
            End Get
            Set(value As Boolean)
                If m_Online = value Then Return
                m_Online = value
                Model.DataServicesFactory.ResetDataServiceConnections()
            End Set
        End Property

        ''' <summary>Host name or address of the offline server; Nothing when none is configured.</summary>
        Public Shared Property OfflineServerName As String

        Public Shared ReadOnly Property IsConfiguredToUseOfflineServer As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(OfflineServerName)
            End Get
        End Property

        ''' <summary>True when this machine is itself the offline server it is configured to use.</summary>
        Public Shared ReadOnly Property IsOfflineServer As Boolean
            Get
                Return IsConfiguredToUseOfflineServer AndAlso String.Equals(OfflineServerName, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>The offline server's ID; used in place of the state server's (1) while offline.</summary>
        Public Shared Property DisconnectedServerID As Integer

        ''' <summary>Connection string of the offline server's local database.</summary>
        Public Shared Property DatabaseConnectionString As String

        ''' <summary>Host name of the web server the data services are reached at.</summary>
        Public Shared ReadOnly Property WebServicesLocation As String
            Get
                Return ProxyServicesManager.ServicesAddress.Host
            End Get
        End Property

        ''' <summary>
        ''' Loads the offline settings: the offline server's name from the file named by
        ''' OfflineServerFileName (first line), DisconnectedServerID and the OfflineDatabase
        ''' connection string. A client hosted in the browser has no offline server. The client
        ''' starts offline when it is configured to use an offline server; the start-up check then
        ''' asks that server whether it has records checked out.
        ''' </summary>
        Public Shared Sub GetOfflineInfo(IsBrowserHosted As Boolean)
            OfflineServerName = Nothing
            If Not IsBrowserHosted Then
                Dim fileName As String = System.Configuration.ConfigurationManager.AppSettings("OfflineServerFileName")
                If Not String.IsNullOrEmpty(fileName) AndAlso IO.File.Exists(fileName) Then
                    OfflineServerName = IO.File.ReadLines(fileName).FirstOrDefault()?.Trim()
                End If
            End If
            Integer.TryParse(System.Configuration.ConfigurationManager.AppSettings("DisconnectedServerID"), DisconnectedServerID)
            DatabaseConnectionString = System.Configuration.ConfigurationManager.ConnectionStrings("OfflineDatabase")?.ConnectionString
            Online = Not IsConfiguredToUseOfflineServer
        End Sub

    End Class

End Namespace
