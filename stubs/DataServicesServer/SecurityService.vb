''' <summary>
''' Stand-in for the security service: configuration values are its own appSettings, the database
''' connection is its TormevoDatabase connection string, sign-ins are kept in the store.
''' </summary>
Public Class SecurityService
    Implements ISecurityDataService

    Public Function GetConfigurationValue(key As String) As String Implements IConfigurationDataService.GetConfigurationValue
        Return ConfigurationManager.AppSettings(key)
    End Function

    Public Sub RecordSucessfulLogin(AppUserID As Integer, UserName As String) Implements ISecurityDataService.RecordSucessfulLogin
        Logins.Enqueue(Tuple.Create(AppUserID, UserName, Date.Now))
    End Sub

    Public Function GetDatabaseConnectionInfo() As String Implements ISecurityDataService.GetDatabaseConnectionInfo
        Return ConfigurationManager.ConnectionStrings("TormevoDatabase")?.ConnectionString
    End Function

End Class
