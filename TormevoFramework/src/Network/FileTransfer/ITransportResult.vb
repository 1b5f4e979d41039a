' Client contract reporting an operation's success flag, message and details.
Namespace Network.FileTransfer
Public Interface ITransportResult
    Inherits IClient


    Property Succeeded As Boolean
    Property Message As String
    Property Details As String

End Interface
End Namespace
