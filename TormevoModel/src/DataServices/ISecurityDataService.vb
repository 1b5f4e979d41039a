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


        ' Users, sign-in and permissions
        ''' <summary>The security rules (lock-out, time-out, password rules).</summary>
        <OperationContract()>
        Function GetSecurityConfiguration() As SecurityConfiguration

        ''' <summary>Saves the user (new when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveAppUser(AppUser As AppUser) As Integer

        ''' <summary>The user of that GUID, else the one of that e-mail address; Nothing when none.</summary>
        <OperationContract()>
        Function GetUserByGUID(GUID As String, EmailAddress As String) As AppUser

        <OperationContract()>
        Function GetUsersByCriteria(Filter As AppUserSearchFilter) As List(Of AppUser)

        ''' <summary>The roles the user holds anywhere, each with its permissions.</summary>
        <OperationContract()>
        Function GetAppUserRolesForUser(AppUserID As Integer) As List(Of AppRole)

        ''' <summary>The permissions of the active roles the user holds, each at the highest access level granted.</summary>
        <OperationContract()>
        Function GetAppPermissionsByAppUserID(AppUserID As Integer) As List(Of AppPermission)

        <OperationContract()>
        Function GetAllAppRoles() As List(Of AppRole)

        ''' <summary>Deletes the role unless someone still holds it; True when deleted.</summary>
        <OperationContract()>
        Function DeleteAppRole(AppRoleID As Integer) As Boolean

        ''' <summary>The role assignments made at that state agency, local agency or clinic (the one given).</summary>
        <OperationContract()>
        Function GetAppUserAppRoleClinicsByLocation(StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of AppUserAppRoleClinic)

        ''' <summary>Saves the role assignments; returns their IDs in order.</summary>
        <OperationContract()>
        Function SaveAppUserAppRoleClinics(AppUserAppRoleClinics As List(Of AppUserAppRoleClinic)) As List(Of Integer)

        <OperationContract()>
        Sub DeleteAppUserAppRoleClinics(AppUserAppRoleClinicIDs As List(Of Integer))

        ''' <summary>The role approvals waiting for a user, local agency or clinic (each filter left out when Nothing).</summary>
        <OperationContract()>
        Function GetAppUserAppRoleClinicApprovals(AppUserID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of AppUserAppRoleClinicApproval)

        <OperationContract()>
        Sub DeleteAppUserAppRoleClinicApprovals(AppUserAppRoleClinicApprovalIDs As List(Of Integer))

        <OperationContract()>
        Function GetAppRoletoStaffTrainingTypes() As List(Of AppRoletoStaffTrainingType)

        ''' <summary>Stores the link of a role to a staff training type; returns its ID.</summary>
        <OperationContract()>
        Function SaveAppRoletoStaffTrainingType(AppRoletoStaffTrainingType As AppRoletoStaffTrainingType) As Integer

        <OperationContract()>
        Sub DeleteAppRoletoStaffTrainingType(ID As Integer)

        ''' <summary>The users whose active roles grant that permission.</summary>
        <OperationContract()>
        Function GetAppUsersByAppPermission(AppPermissionID As Integer) As List(Of AppUser)

        ''' <summary>Every staff training type.</summary>
        <OperationContract()>
        Function GetStaffTrainingTypes() As List(Of StaffTrainingType)

        ''' <summary>Stores the staff training type; returns its ID.</summary>
        <OperationContract()>
        Function SaveStaffTrainingType(StaffTrainingType As StaffTrainingType) As Integer

        ''' <summary>Every staff training history record.</summary>
        <OperationContract()>
        Function GetStaffTrainingHistories() As List(Of StaffTrainingHistory)

        ''' <summary>Stores the staff training history record; returns its ID.</summary>
        <OperationContract()>
        Function SaveStaffTrainingHistory(StaffTrainingHistory As StaffTrainingHistory) As Integer

        ''' <summary>The education records of that user.</summary>
        <OperationContract()>
        Function GetStaffEducationsByAppUserID(AppUserID As Integer) As List(Of StaffEducation)

        ''' <summary>Stores the education record (new when its ID is 0) and returns it as stored.</summary>
        <OperationContract()>
        Function SaveStaffEducation(StaffEducation As StaffEducation) As StaffEducation

        ''' <summary>Removes the education record; False when there was none.</summary>
        <OperationContract()>
        Function DeleteStaffEducation(ID As Integer) As Boolean

        ''' <summary>The role approval of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetAppUserAppRoleClinicApprovalByID(ID As Integer) As AppUserAppRoleClinicApproval

        ''' <summary>Stores the role approvals (new ones get IDs); one status message per approval, in order, with its ID.</summary>
        <OperationContract()>
        Function SaveAppUserAppRoleClinicApprovals(Approvals As List(Of AppUserAppRoleClinicApproval)) As List(Of UpdateRecordStatusMessage)

        ''' <summary>Stores the role (a new one, ID 0, gets the next ID); returns its ID.</summary>
        <OperationContract()>
        Function SaveAppRole(AppRole As AppRole) As Integer

        ''' <summary>The ID of the family the user belongs to; 0 when none.</summary>
        <OperationContract()>
        Function GetAppUserToFamilyByAppUserID(AppUserID As Integer) As Integer

        ''' <summary>The profile the external sign-in service keeps for that user name; Nothing when it has none.</summary>
        <OperationContract()>
        Function GetExternalUserProfile(UserName As String) As UserProfileResponse

    End Interface

End Namespace
