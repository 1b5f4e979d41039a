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

        ''' <summary>Every permission, system tasks included.</summary>
        <OperationContract()>
        Function GetAllAppPermissionsAndSystemTasks() As List(Of AppPermission)

        ''' <summary>The user's role assignments (clinic, local or state agency).</summary>
        <OperationContract()>
        Function GetAllAppUserAppRoleClinicByAppUserID(AppUserID As Integer) As List(Of AppUserAppRoleClinic)

        ''' <summary>The security question the user chose; Nothing when none.</summary>
        <OperationContract()>
        Function GetSecurityQuestion(UserName As String) As SecurityQuestion

        ''' <summary>The security questions offered to users of that type.</summary>
        <OperationContract()>
        Function GetSecurityQuestions(AppUserTypeID As Integer) As List(Of SecurityQuestion)

        ''' <summary>The user of that user name; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetUserByUserName(UserName As String) As AppUser

        <OperationContract()>
        Function GetUser(ID As Integer) As AppUser

    End Interface

End Namespace
