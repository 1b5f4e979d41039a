Namespace Tormevo.Model

    ''' <summary>
    ''' Users, roles, permissions and sign-in records; also answers configuration values.
    ''' </summary>
    <ServiceContract()>
    Public Interface ISecurityDataService
        Inherits IConfigurationDataService

        <OperationContract()>
        Sub RecordSucessfulLogin(AppUserID As Integer, UserName As String)

        ''' <summary>The connection string of the server's database.</summary>
        <OperationContract()>
        Function GetDatabaseConnectionInfo() As String

    End Interface

End Namespace
