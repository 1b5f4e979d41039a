''' <summary>
''' Stand-in for the security service: configuration values are its own appSettings, the database
''' connection is its TormevoDatabase connection string; sign-ins, users, permissions, role assignments
''' and security questions are kept in the store.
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

    Public Function GetAllAppPermissionsAndSystemTasks() As List(Of AppPermission) Implements ISecurityDataService.GetAllAppPermissionsAndSystemTasks
        Return Table(Of AppPermission).All()
    End Function

    Public Function GetAllAppUserAppRoleClinicByAppUserID(AppUserID As Integer) As List(Of AppUserAppRoleClinic) Implements ISecurityDataService.GetAllAppUserAppRoleClinicByAppUserID
        Return Table(Of AppUserAppRoleClinic).Where(Function(r) r.AppUserID = AppUserID)
    End Function

    Public Function GetSecurityQuestion(UserName As String) As SecurityQuestion Implements ISecurityDataService.GetSecurityQuestion
        Dim questionID As Integer? = UserNamed(UserName)?.SecurityQuestionID
        Return If(questionID.HasValue, Table(Of SecurityQuestion).Find(questionID.Value), Nothing)
    End Function

    Public Function GetSecurityQuestions(AppUserTypeID As Integer) As List(Of SecurityQuestion) Implements ISecurityDataService.GetSecurityQuestions
        Throw Lacks("SecurityQuestion.AppUserTypeID")
    End Function

    Public Function GetUserByUserName(UserName As String) As AppUser Implements ISecurityDataService.GetUserByUserName
        Return UserNamed(UserName)
    End Function

    Public Function GetUser(ID As Integer) As AppUser Implements ISecurityDataService.GetUser
        Return Table(Of AppUser).Find(ID)
    End Function

End Class
