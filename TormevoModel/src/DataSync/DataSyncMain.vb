Imports Tormevo.Model
Imports Tormevo.ProxyService

Namespace DataSync.Framework

    ''' <summary>
    ''' What kind of client this installation is for checking clinics out and in: the ClientType
    ''' setting names it (a ClientTypeEnum name); without the setting a client configured to use an
    ''' offline server is that hub itself (OFFLINE_HUB) when the server is this machine, else a
    ''' client of it (OFFLINE_CPA), and any other client is ONLINE.
    ''' </summary>
    Public NotInheritable Class DataSyncMain

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ClientType As ClientTypeEnum
            Get
                Dim setting As String = System.Configuration.ConfigurationManager.AppSettings("ClientType")
                Dim configured As ClientTypeEnum
                If Not String.IsNullOrEmpty(setting) AndAlso [Enum].TryParse(setting, True, configured) Then Return configured
                If DisconnectedParameters.IsOfflineServer Then Return ClientTypeEnum.OFFLINE_HUB
                If DisconnectedParameters.IsConfiguredToUseOfflineServer Then Return ClientTypeEnum.OFFLINE_CPA
                Return ClientTypeEnum.ONLINE
            End Get
        End Property

        ''' <summary>True for a client that works through an offline server (hub) rather than with the state server.</summary>
        Public Shared ReadOnly Property IsHubClient As Boolean
            Get
                Select Case ClientType
                    Case ClientTypeEnum.OFFLINE_CPA, ClientTypeEnum.OFFLINE_DTC, ClientTypeEnum.DisconnectedHUB
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

    End Class

End Namespace
