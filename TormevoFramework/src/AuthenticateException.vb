''' <summary>
''' Exception for a failed login that keeps the supplied user name and password and passes the
''' reason code to the base Key.
''' </summary>
Public Class AuthenticateException
    Inherits FtpException

    Public Enum AuthenticateMessages As Byte
        UnknownReason = &H0
        AuthenticationFailed = &H1
    End Enum

    Public Sub New(user As String,
                   pw As String,
                   Optional message As AuthenticateMessages = AuthenticateMessages.UnknownReason,
                   Optional ex As Exception = Nothing)
        MyBase.New(message, ex)
        _Username = user
        _Password = pw
    End Sub

    Public ReadOnly Property Username As String
    Public ReadOnly Property Password As String


    ''' <summary>
    ''' The text is the same for every Key value and shows the user name but never the password.
    ''' </summary>
    Public Overrides ReadOnly Property Message As String
        Get
            Return String.Format("Authentication failed. Username: '{0}'",
                                 Username)
        End Get
    End Property
End Class
