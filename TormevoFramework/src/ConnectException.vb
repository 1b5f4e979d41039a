''' <summary>
''' Exception for a connection to a host and port that could not be established, keeping both values
''' for reporting. The reason code is passed to the base class as the Key byte, and Message turns
''' that byte back into readable text.
''' </summary>
Public Class ConnectException
    Inherits FtpException

    Public Enum ConnectMessages As Byte
        UnknownReason = &H0
        IsBusy = &H1
        IsCancelling = &H2
        IsFatal = &H3
        IsNonFatal = &H4
        PortInvalid = &H5
        HostNotFound = &H6
        ConnectionFailed = &H7
    End Enum

    Public Sub New(host As String,
                   port As Integer,
                   Optional message As ConnectMessages = ConnectMessages.UnknownReason,
                   Optional ex As Exception = Nothing)
        MyBase.New(message, ex)
        _HostName = host
        _PortNumber = port
    End Sub

    Public ReadOnly Property HostName As String
    Public ReadOnly Property PortNumber As Integer

    Public Overrides ReadOnly Property Message As String
        Get
            Dim s As String = "Indeterminate failure"
            ' Key is matched against the enum values. UnknownReason, ConnectionFailed and any
            ' unlisted byte keep the default text. For example, Key 6 with host "ftp" and port 21
            ' gives "Host not found: Connection not established. Host: 'ftp' , Port: '21'".
            Select Case MyBase.Key
                Case ConnectMessages.IsBusy
                    s = "Server busy"
                Case ConnectMessages.IsCancelling
                    s = "Server cancelling"
                Case ConnectMessages.IsFatal
                    s = "Fatal error"
                Case ConnectMessages.IsNonFatal
                    s = "Non-fatal error"
                Case ConnectMessages.PortInvalid
                    s = "Port invalid"
                Case ConnectMessages.HostNotFound
                    s = "Host not found"
            End Select

            Return String.Format("{0}: Connection not established. Host: '{1}' , Port: '{2}'",
                                 s,
                                 HostName,
                                 PortNumber)
        End Get
    End Property
End Class
