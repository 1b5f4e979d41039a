''' <summary>
''' Exception for an unusable directory that keeps its name and passes the reason byte to the base
''' Key.
''' </summary>
Public Class FtpInvalidDirectoryException
    Inherits FtpException

    Public Enum InvalidDirectoryMessages As Byte
        UnknownReason = &H0
        InvalidDirectory = &H1
    End Enum

    Public Sub New(directory As String,
                   Optional message As InvalidDirectoryMessages = InvalidDirectoryMessages.UnknownReason,
                   Optional ex As Exception = Nothing)
        MyBase.New(message, ex)
        _DirectoryName = directory
    End Sub

    Public ReadOnly Property DirectoryName As String

    Public Overrides ReadOnly Property Message As String
        Get
            ' The text does not vary with Key: directory "a/b" gives "Invalid directory.
            ' Directory: 'a/b'".
            Return String.Format("Invalid directory. Directory: '{0}'", DirectoryName)
        End Get
    End Property
End Class
