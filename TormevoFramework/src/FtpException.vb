''' <summary>
''' Base for the FTP exceptions. It stores the reason byte as Key and passes an empty message, so
''' each subclass composes Message itself.
''' </summary>
Public MustInherit Class FtpException
    Inherits Exception
    Implements IFtpException

    Public Sub New(msgKey As Byte, Optional ex As Exception = Nothing)
        MyBase.New("", ex)
        _Key = msgKey
    End Sub

    Public ReadOnly Property Key As Byte Implements IFtpException.Key


    Public MustOverride Overrides ReadOnly Property Message As String Implements IFtpException.Message
End Class
