''' <summary>
''' Contract implemented by FtpException: a reason byte plus its message text.
''' </summary>
Public Interface IFtpException

    ReadOnly Property Key As Byte
    ReadOnly Property Message As String

End Interface
