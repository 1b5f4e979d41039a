Namespace Tormevo.Model

    ''' <summary>
    ''' Ftp config record, as the view models read it.
    ''' </summary>
    Public Class FtpConfig
        Inherits ModelBase

        Public Property FtpConfigTypeID As Integer
        Public Property FormulaSupplierID As Integer?
        Public Property FTPHost As String
        Public Property Port As Integer
        Public Property UserName As String
        ''' <summary>The password as typed; the service keeps it in PasswordE.</summary>
        Public Property Password As String
        Public Property PasswordE As Byte()
        ''' <summary>An FtpModule.FtpSecurityOptions value.</summary>
        Public Property SecurityType As Integer
        Public Property InputDirectory As String
        Public Property OutputDirectory As String

        Public Shared Function GetFtpConfig(FtpConfigTypeID As Integer) As FtpConfig
            Return DataServicesFactory.GetCommonDataservice().GetFtpConfig(FtpConfigTypeID)
        End Function

        Public Shared Function GetFtpConfigByFormulaSupplierID(FormulaSupplierID As Integer) As FtpConfig
            Return DataServicesFactory.GetCommonDataservice().GetFtpConfigByFormulaSupplierID(FormulaSupplierID)
        End Function

        ''' <summary>Saves the settings; returns their ID.</summary>
        Public Function Save() As Integer
            Return DataServicesFactory.GetCommonDataservice().SaveFtpConfig(Me)
        End Function

    End Class

End Namespace
