' Contract holding separate clients for connecting, authenticating and transport.
Namespace Network.FileTransfer
Public Interface IFtpClient

    Property ConnectClient As IClient
    Property AuthenticateClient As IClient
    Property TransportClient As IClient

End Interface
End Namespace
