Namespace Tormevo.Model

    ''' <summary>
    ''' Sign-in: the server the client talks to, the address it sees the client at, and whether that
    ''' server is a disconnected (offline) hub.
    ''' </summary>
    <ServiceContract()>
    Public Interface ILoginDataService

        ''' <summary>True when the server answering is an offline hub (its IsDisconnectedHub setting).</summary>
        <OperationContract()>
        Function IsDisconnectedHub() As Boolean

        <OperationContract()>
        Function GetServerName() As String

        ''' <summary>The calling client's IP address as the server sees it.</summary>
        <OperationContract()>
        Function GetIPAddress() As String

    End Interface

End Namespace
