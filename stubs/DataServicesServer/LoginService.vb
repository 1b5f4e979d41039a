''' <summary>
''' Stand-in for the login service: this machine's name, the caller's address, and whether this
''' server is an offline hub (its IsDisconnectedHub setting).
''' </summary>
Public Class LoginService
    Implements ILoginDataService

    Public Function IsDisconnectedHub() As Boolean Implements ILoginDataService.IsDisconnectedHub
        Return Boolean.Parse(If(ConfigurationManager.AppSettings("IsDisconnectedHub"), "false"))
    End Function

    Public Function GetServerName() As String Implements ILoginDataService.GetServerName
        Return Environment.MachineName
    End Function

    Public Function GetIPAddress() As String Implements ILoginDataService.GetIPAddress
        Dim remote = CType(OperationContext.Current.IncomingMessageProperties(Channels.RemoteEndpointMessageProperty.Name), Channels.RemoteEndpointMessageProperty)
        Return remote.Address
    End Function

End Class
