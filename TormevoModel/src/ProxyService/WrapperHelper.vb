Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Addresses the screens open outside the data services: the help pages kept on the offline
    ''' server.
    ''' </summary>
    Public NotInheritable Class WrapperHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The address of a help page on the offline help server: under the appSettings
        ''' OfflineHelpAddress when it is set, else under Help/ on the offline server (or, with none
        ''' configured, on the data services' host).
        ''' </summary>
        Public Shared Function GetOfflineHelpServerURI(Page As String) As Uri
            Dim configured As String = System.Configuration.ConfigurationManager.AppSettings("OfflineHelpAddress")
            Dim helpRoot As Uri
            If Not String.IsNullOrEmpty(configured) Then
                helpRoot = New Uri(If(configured.EndsWith("/"), configured, configured & "/"))
            Else
                Dim address As New UriBuilder(ProxyServicesManager.ServicesAddress) With {.Path = "Help/"}
                If DisconnectedParameters.IsConfiguredToUseOfflineServer Then address.Host = DisconnectedParameters.OfflineServerName
                helpRoot = address.Uri
            End If
            Return New Uri(helpRoot, Page)
        End Function

    End Class

End Namespace
