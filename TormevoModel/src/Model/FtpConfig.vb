Namespace Tormevo.Model

    ''' <summary>
    ''' Ftp config record, as the view models read it.
    ''' </summary>
    Public Class FtpConfig
        Inherits ModelBase

        Public Property FtpConfigTypeID As Integer

    End Class

End Namespace
