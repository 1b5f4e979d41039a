Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the security data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class SecurityDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ISecurityDataService)
        Implements Model.ISecurityDataService

        ''' <summary>
        ''' The base receives SecurityService as the name. Under CreateClient's relative Uri
        ''' resolution, that name becomes the last path segment after ServicesAddress. Every method
        ''' below implements an interface member by exact signature, so changing
        ''' ISecurityDataService means changing the matching method here.
        ''' </summary>
        Public Sub New()
            MyBase.New("SecurityService")
        End Sub

        ''' <summary>
        ''' This member is bound to IConfigurationDataService rather than ISecurityDataService.
        ''' Callers holding either interface reference reach this same method. The key string goes
        ''' through untouched, with no trimming or null check.
        ''' </summary>
        Public Function GetConfigurationValue(key As String) As String Implements Model.IConfigurationDataService.GetConfigurationValue
            Return Service.GetConfigurationValue(key)
        End Function

        ''' <summary>
        ''' Both the ID and the user name are sent. The wrapper does not check that they belong to
        ''' the same user.
        ''' </summary>
        Public Sub RecordSucessfulLogin(AppUserID As Integer, UserName As String) Implements Model.ISecurityDataService.RecordSucessfulLogin
            Service.RecordSucessfulLogin(AppUserID, UserName)
        End Sub

        ''' <summary>
        ''' The string comes straight from the service. The wrapper neither parses nor stores it.
        ''' </summary>
        Public Function GetDatabaseConnectionInfo() As String Implements Model.ISecurityDataService.GetDatabaseConnectionInfo
            Return Service.GetDatabaseConnectionInfo()
        End Function

        Public Function GetAllAppPermissionsAndSystemTasks() As List(Of Model.AppPermission) Implements Model.ISecurityDataService.GetAllAppPermissionsAndSystemTasks
            Return Service.GetAllAppPermissionsAndSystemTasks()
        End Function

        ''' <summary>
        ''' This lookup is keyed by the user's ID. GetAppUserAppRoleClinicsByLocation below filters
        ''' the same kind of record by place instead.
        ''' </summary>
        Public Function GetAllAppUserAppRoleClinicByAppUserID(AppUserID As Integer) As List(Of Model.AppUserAppRoleClinic) Implements Model.ISecurityDataService.GetAllAppUserAppRoleClinicByAppUserID
            Return Service.GetAllAppUserAppRoleClinicByAppUserID(AppUserID)
        End Function

        ''' <summary>
        ''' Takes a user name and returns one question. GetSecurityQuestions below takes a user type
        ''' ID and returns a list.
        ''' </summary>
        Public Function GetSecurityQuestion(UserName As String) As Model.SecurityQuestion Implements Model.ISecurityDataService.GetSecurityQuestion
            Return Service.GetSecurityQuestion(UserName)
        End Function

        Public Function GetSecurityQuestions(AppUserTypeID As Integer) As List(Of Model.SecurityQuestion) Implements Model.ISecurityDataService.GetSecurityQuestions
            Return Service.GetSecurityQuestions(AppUserTypeID)
        End Function

        ''' <summary>
        ''' Looks the user up by name. GetUser below does the same by numeric ID. Both return the
        ''' service's AppUser as is.
        ''' </summary>
        Public Function GetUserByUserName(UserName As String) As Model.AppUser Implements Model.ISecurityDataService.GetUserByUserName
            Return Service.GetUserByUserName(UserName)
        End Function

        Public Function GetUser(ID As Integer) As Model.AppUser Implements Model.ISecurityDataService.GetUser
            Return Service.GetUser(ID)
        End Function

        ' Users, sign-in and permissions
        Public Function GetSecurityConfiguration() As Model.SecurityConfiguration Implements Model.ISecurityDataService.GetSecurityConfiguration
            Return Service.GetSecurityConfiguration()
        End Function

        ''' <summary>
        ''' Whatever Integer the service returns is handed back unchanged. The wrapper does not
        ''' write it into AppUser.
        ''' </summary>
        Public Function SaveAppUser(AppUser As Model.AppUser) As Integer Implements Model.ISecurityDataService.SaveAppUser
            Return Service.SaveAppUser(AppUser)
        End Function

        ''' <summary>
        ''' Both values are forwarded together in one call. Any rule about how GUID and EmailAddress
        ''' must match is applied by the service, not here.
        ''' </summary>
        Public Function GetUserByGUID(GUID As String, EmailAddress As String) As Model.AppUser Implements Model.ISecurityDataService.GetUserByGUID
            Return Service.GetUserByGUID(GUID, EmailAddress)
        End Function

        ''' <summary>
        ''' The filter object is sent whole. Any filter fields left unset are the service's to
        ''' interpret.
        ''' </summary>
        Public Function GetUsersByCriteria(Filter As Model.AppUserSearchFilter) As List(Of Model.AppUser) Implements Model.ISecurityDataService.GetUsersByCriteria
            Return Service.GetUsersByCriteria(Filter)
        End Function

        Public Function GetAppUserRolesForUser(AppUserID As Integer) As List(Of Model.AppRole) Implements Model.ISecurityDataService.GetAppUserRolesForUser
            Return Service.GetAppUserRolesForUser(AppUserID)
        End Function

        Public Function GetAppPermissionsByAppUserID(AppUserID As Integer) As List(Of Model.AppPermission) Implements Model.ISecurityDataService.GetAppPermissionsByAppUserID
            Return Service.GetAppPermissionsByAppUserID(AppUserID)
        End Function

        Public Function GetAllAppRoles() As List(Of Model.AppRole) Implements Model.ISecurityDataService.GetAllAppRoles
            Return Service.GetAllAppRoles()
        End Function

        ''' <summary>
        ''' The Boolean result is the service's own. The wrapper turns no failure into False, so a
        ''' faulted call surfaces as an exception instead.
        ''' </summary>
        Public Function DeleteAppRole(AppRoleID As Integer) As Boolean Implements Model.ISecurityDataService.DeleteAppRole
            Return Service.DeleteAppRole(AppRoleID)
        End Function

        ''' <summary>
        ''' Any of the three IDs may be Nothing. Nothing is forwarded as Nothing, and the wrapper
        ''' supplies no default.
        ''' </summary>
        Public Function GetAppUserAppRoleClinicsByLocation(StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of Model.AppUserAppRoleClinic) Implements Model.ISecurityDataService.GetAppUserAppRoleClinicsByLocation
            Return Service.GetAppUserAppRoleClinicsByLocation(StateAgencyID, LocalAgencyID, ClinicID)
        End Function

        ''' <summary>
        ''' The list goes in one call and a List(Of Integer) comes back. The wrapper does not pair
        ''' the returned integers with the records it sent.
        ''' </summary>
        Public Function SaveAppUserAppRoleClinics(AppUserAppRoleClinics As List(Of Model.AppUserAppRoleClinic)) As List(Of Integer) Implements Model.ISecurityDataService.SaveAppUserAppRoleClinics
            Return Service.SaveAppUserAppRoleClinics(AppUserAppRoleClinics)
        End Function

        ''' <summary>
        ''' IDs are sent as a list in a single call. An empty list is forwarded as is.
        ''' </summary>
        Public Sub DeleteAppUserAppRoleClinics(AppUserAppRoleClinicIDs As List(Of Integer)) Implements Model.ISecurityDataService.DeleteAppUserAppRoleClinics
            Service.DeleteAppUserAppRoleClinics(AppUserAppRoleClinicIDs)
        End Sub

        ''' <summary>
        ''' All three parameters are nullable and passed through unchanged. AppUserID here takes the
        ''' first slot, whereas the location overload above starts with StateAgencyID.
        ''' </summary>
        Public Function GetAppUserAppRoleClinicApprovals(AppUserID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of Model.AppUserAppRoleClinicApproval) Implements Model.ISecurityDataService.GetAppUserAppRoleClinicApprovals
            Return Service.GetAppUserAppRoleClinicApprovals(AppUserID, LocalAgencyID, ClinicID)
        End Function

        ''' <summary>
        ''' The ID list is forwarded in one call, like DeleteAppUserAppRoleClinics above. The
        ''' wrapper does no per-item checking.
        ''' </summary>
        Public Sub DeleteAppUserAppRoleClinicApprovals(AppUserAppRoleClinicApprovalIDs As List(Of Integer)) Implements Model.ISecurityDataService.DeleteAppUserAppRoleClinicApprovals
            Service.DeleteAppUserAppRoleClinicApprovals(AppUserAppRoleClinicApprovalIDs)
        End Sub

        Public Function GetAppRoletoStaffTrainingTypes() As List(Of Model.AppRoletoStaffTrainingType) Implements Model.ISecurityDataService.GetAppRoletoStaffTrainingTypes
            Return Service.GetAppRoletoStaffTrainingTypes()
        End Function

        Public Function SaveAppRoletoStaffTrainingType(AppRoletoStaffTrainingType As Model.AppRoletoStaffTrainingType) As Integer Implements Model.ISecurityDataService.SaveAppRoletoStaffTrainingType
            Return Service.SaveAppRoletoStaffTrainingType(AppRoletoStaffTrainingType)
        End Function

        ''' <summary>
        ''' This is a Sub, so the caller gets no indication here of whether a row was removed. Only
        ''' an exception from Service signals failure.
        ''' </summary>
        Public Sub DeleteAppRoletoStaffTrainingType(ID As Integer) Implements Model.ISecurityDataService.DeleteAppRoletoStaffTrainingType
            Service.DeleteAppRoletoStaffTrainingType(ID)
        End Sub


        Public Function GetAppUsersByAppPermission(AppPermissionID As Integer) As List(Of Model.AppUser) Implements Model.ISecurityDataService.GetAppUsersByAppPermission
            Return Service.GetAppUsersByAppPermission(AppPermissionID)
        End Function

        Public Function GetStaffTrainingTypes() As List(Of Model.StaffTrainingType) Implements Model.ISecurityDataService.GetStaffTrainingTypes
            Return Service.GetStaffTrainingTypes()
        End Function

        Public Function SaveStaffTrainingType(StaffTrainingType As Model.StaffTrainingType) As Integer Implements Model.ISecurityDataService.SaveStaffTrainingType
            Return Service.SaveStaffTrainingType(StaffTrainingType)
        End Function

        Public Function GetStaffTrainingHistories() As List(Of Model.StaffTrainingHistory) Implements Model.ISecurityDataService.GetStaffTrainingHistories
            Return Service.GetStaffTrainingHistories()
        End Function

        Public Function SaveStaffTrainingHistory(StaffTrainingHistory As Model.StaffTrainingHistory) As Integer Implements Model.ISecurityDataService.SaveStaffTrainingHistory
            Return Service.SaveStaffTrainingHistory(StaffTrainingHistory)
        End Function

        Public Function GetStaffEducationsByAppUserID(AppUserID As Integer) As List(Of Model.StaffEducation) Implements Model.ISecurityDataService.GetStaffEducationsByAppUserID
            Return Service.GetStaffEducationsByAppUserID(AppUserID)
        End Function

        ''' <summary>
        ''' The service's StaffEducation is returned. The wrapper does not copy it back into the
        ''' argument, so callers should use the return value.
        ''' </summary>
        Public Function SaveStaffEducation(StaffEducation As Model.StaffEducation) As Model.StaffEducation Implements Model.ISecurityDataService.SaveStaffEducation
            Return Service.SaveStaffEducation(StaffEducation)
        End Function

        ''' <summary>
        ''' Returns the service's Boolean. This differs from DeleteAppRoletoStaffTrainingType above,
        ''' which returns nothing.
        ''' </summary>
        Public Function DeleteStaffEducation(ID As Integer) As Boolean Implements Model.ISecurityDataService.DeleteStaffEducation
            Return Service.DeleteStaffEducation(ID)
        End Function

        Public Function GetAppUserAppRoleClinicApprovalByID(ID As Integer) As Model.AppUserAppRoleClinicApproval Implements Model.ISecurityDataService.GetAppUserAppRoleClinicApprovalByID
            Return Service.GetAppUserAppRoleClinicApprovalByID(ID)
        End Function

        ''' <summary>
        ''' The whole batch goes in one call. The result is a list of status messages from the
        ''' service rather than IDs, and the wrapper passes it through without inspecting it.
        ''' </summary>
        Public Function SaveAppUserAppRoleClinicApprovals(Approvals As List(Of Model.AppUserAppRoleClinicApproval)) As List(Of Model.UpdateRecordStatusMessage) Implements Model.ISecurityDataService.SaveAppUserAppRoleClinicApprovals
            Return Service.SaveAppUserAppRoleClinicApprovals(Approvals)
        End Function

        Public Function SaveAppRole(AppRole As Model.AppRole) As Integer Implements Model.ISecurityDataService.SaveAppRole
            Return Service.SaveAppRole(AppRole)
        End Function

        ''' <summary>
        ''' The Integer result is returned as given by the service. The wrapper attaches no meaning
        ''' to it.
        ''' </summary>
        Public Function GetAppUserToFamilyByAppUserID(AppUserID As Integer) As Integer Implements Model.ISecurityDataService.GetAppUserToFamilyByAppUserID
            Return Service.GetAppUserToFamilyByAppUserID(AppUserID)
        End Function

        ''' <summary>
        ''' Takes only a user name. The response object comes back from the service unchanged.
        ''' </summary>
        Public Function GetExternalUserProfile(UserName As String) As Model.UserProfileResponse Implements Model.ISecurityDataService.GetExternalUserProfile
            Return Service.GetExternalUserProfile(UserName)
        End Function

    End Class

End Namespace
