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
        Return Table(Of SecurityQuestion).Where(Function(q) q.AppUserTypeID = AppUserTypeID)
    End Function

    Public Function GetUserByUserName(UserName As String) As AppUser Implements ISecurityDataService.GetUserByUserName
        Return UserNamed(UserName)
    End Function

    Public Function GetUser(ID As Integer) As AppUser Implements ISecurityDataService.GetUser
        Return Table(Of AppUser).Find(ID)
    End Function

    ' Users, sign-in and permissions
    ''' <summary>The saved rules; until some are saved, three attempts, a 30-minute wait and time-out, 90-day passwords of 8 to 20 characters.</summary>
    Public Function GetSecurityConfiguration() As SecurityConfiguration Implements ISecurityDataService.GetSecurityConfiguration
        Return If(Table(Of SecurityConfiguration).All().FirstOrDefault(), New SecurityConfiguration With {
            .MaximumFailedAttempts = 3, .ReattemptWaitPeriodInMinutes = 30, .TimeoutPeriodInMinutes = 30, .PasswordExpiryInDays = 90,
            .PasswordMinimumCharacters = 8, .PasswordMaximumCharacters = 20, .PasswordMinimumNumeric = 1, .PasswordMinimumUppercase = 1})
    End Function

    Public Function SaveAppUser(AppUser As AppUser) As Integer Implements ISecurityDataService.SaveAppUser
        Return Table(Of AppUser).Save(AppUser)
    End Function

    Public Function GetUserByGUID(GUID As String, EmailAddress As String) As AppUser Implements ISecurityDataService.GetUserByGUID
        Dim users = Table(Of AppUser).All()
        Return If(users.FirstOrDefault(Function(u) Not String.IsNullOrEmpty(GUID) AndAlso String.Equals(u.GUID, GUID, StringComparison.OrdinalIgnoreCase)),
                  users.FirstOrDefault(Function(u) Not String.IsNullOrEmpty(EmailAddress) AndAlso String.Equals(If(u.EmailAddress, u.Person?.EmailAddress), EmailAddress, StringComparison.OrdinalIgnoreCase)))
    End Function

    ''' <summary>
    ''' The user ID (the user name) and the first and last names (the user's or the person's) match
    ''' exactly or by their start; type IDs none means any. When any level is asked for, the user
    ''' must hold a role at one of the asked levels (the state agency, or one of the local agencies
    ''' or clinics chosen).
    ''' </summary>
    Public Function GetUsersByCriteria(Filter As AppUserSearchFilter) As List(Of AppUser) Implements ISecurityDataService.GetUsersByCriteria
        Dim matches = Function(value As String, wanted As String, exact As Boolean) String.IsNullOrEmpty(wanted) OrElse
            If(exact, String.Equals(value, wanted, StringComparison.OrdinalIgnoreCase), If(value, "").StartsWith(wanted, StringComparison.OrdinalIgnoreCase))
        Dim typeIDs = If(Filter.ManageableAppUserTypeIDs, New List(Of Integer))
        Dim roleUserIDs = Table(Of AppUserAppRoleClinic).Where(Function(r) r.AppRoleID = Filter.SelectedAppRoleID).Select(Function(r) r.AppUserID).ToList()
        Dim anyLevel As Boolean = Filter.GetStateUsers OrElse Filter.GetLocalAgencyUsers OrElse Filter.GetClinicUsers
        Dim levelUserIDs = Table(Of AppUserAppRoleClinic).Where(Function(r)
                                                                     If r.ClinicID.HasValue Then Return Filter.GetClinicUsers AndAlso If(Filter.SelectedClinicIds, New List(Of Integer)).Contains(r.ClinicID.Value)
                                                                     If r.LocalAgencyID.HasValue Then Return Filter.GetLocalAgencyUsers AndAlso If(Filter.SelectedLocalAgencyIds, New List(Of Integer)).Contains(r.LocalAgencyID.Value)
                                                                     Return Filter.GetStateUsers AndAlso r.StateAgencyID.GetValueOrDefault() = Filter.SelectedStateAgencyId
                                                                 End Function).Select(Function(r) r.AppUserID).ToList()
        Return Table(Of AppUser).Where(Function(u) (matches(u.FirstName, Filter.FirstName, Filter.IsFirstNameExact) OrElse matches(u.Person?.FirstName, Filter.FirstName, Filter.IsFirstNameExact)) AndAlso
            (matches(u.LastName, Filter.LastName, Filter.IsLastNameExact) OrElse matches(u.Person?.LastName, Filter.LastName, Filter.IsLastNameExact)) AndAlso
            matches(If(u.EmailAddress, u.Person?.EmailAddress), Filter.EmailAddress, False) AndAlso
            matches(u.UserName, Filter.UserID, Filter.IsUserIDExact) AndAlso
            (Not Filter.ActiveUsersOnly OrElse u.IsActive) AndAlso
            (Not Filter.ArchivedUsersOnly OrElse u.IsArchived) AndAlso
            (Not Filter.LockedUsersOnly OrElse u.IsAccountLocked) AndAlso
            (typeIDs.Count = 0 OrElse typeIDs.Contains(u.AppUserTypeID)) AndAlso
            (Filter.SelectedAppUserTypeID = 0 OrElse u.AppUserTypeID = Filter.SelectedAppUserTypeID) AndAlso
            (Filter.SelectedAppRoleID = 0 OrElse roleUserIDs.Contains(u.ID)) AndAlso
            (Not anyLevel OrElse levelUserIDs.Contains(u.ID)))
    End Function

    Public Function GetAppUserRolesForUser(AppUserID As Integer) As List(Of AppRole) Implements ISecurityDataService.GetAppUserRolesForUser
        Dim roleIDs = Table(Of AppUserAppRoleClinic).Where(Function(r) r.AppUserID = AppUserID).Select(Function(r) r.AppRoleID).ToList()
        Return Table(Of AppRole).Where(Function(r) roleIDs.Contains(r.ID))
    End Function

    Public Function GetAppPermissionsByAppUserID(AppUserID As Integer) As List(Of AppPermission) Implements ISecurityDataService.GetAppPermissionsByAppUserID
        Return GetAppUserRolesForUser(AppUserID).Where(Function(r) r.IsActive AndAlso r.AppPermissions IsNot Nothing).
            SelectMany(Function(r) r.AppPermissions).GroupBy(Function(p) p.PermissionCode).
            Select(Function(g) g.OrderByDescending(Function(p) p.AccessLevel).First()).ToList()
    End Function

    Public Function GetAllAppRoles() As List(Of AppRole) Implements ISecurityDataService.GetAllAppRoles
        Return Table(Of AppRole).All()
    End Function

    Public Function DeleteAppRole(AppRoleID As Integer) As Boolean Implements ISecurityDataService.DeleteAppRole
        If Table(Of AppUserAppRoleClinic).Where(Function(a) a.AppRoleID = AppRoleID).Any() Then Return False
        Return Table(Of AppRole).Remove(AppRoleID)
    End Function

    Public Function GetAppUserAppRoleClinicsByLocation(StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of AppUserAppRoleClinic) Implements ISecurityDataService.GetAppUserAppRoleClinicsByLocation
        ' Assignments keep only the IDs of their level: a clinic's has no agency IDs, an agency's no clinic ID.
        If ClinicID.HasValue Then Return Table(Of AppUserAppRoleClinic).Where(Function(a) a.ClinicID.HasValue AndAlso a.ClinicID.Value = ClinicID.Value)
        If LocalAgencyID.HasValue Then Return Table(Of AppUserAppRoleClinic).Where(Function(a) Not a.ClinicID.HasValue AndAlso a.LocalAgencyID.HasValue AndAlso a.LocalAgencyID.Value = LocalAgencyID.Value)
        Return Table(Of AppUserAppRoleClinic).Where(Function(a) Not a.ClinicID.HasValue AndAlso Not a.LocalAgencyID.HasValue AndAlso a.StateAgencyID.GetValueOrDefault() = StateAgencyID.GetValueOrDefault())
    End Function

    Public Function SaveAppUserAppRoleClinics(AppUserAppRoleClinics As List(Of AppUserAppRoleClinic)) As List(Of Integer) Implements ISecurityDataService.SaveAppUserAppRoleClinics
        Return AppUserAppRoleClinics.Select(Function(a) Table(Of AppUserAppRoleClinic).Save(a)).ToList()
    End Function

    Public Sub DeleteAppUserAppRoleClinics(AppUserAppRoleClinicIDs As List(Of Integer)) Implements ISecurityDataService.DeleteAppUserAppRoleClinics
        AppUserAppRoleClinicIDs.ForEach(Sub(id) Table(Of AppUserAppRoleClinic).Remove(id))
    End Sub

    Public Function GetAppUserAppRoleClinicApprovals(AppUserID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of AppUserAppRoleClinicApproval) Implements ISecurityDataService.GetAppUserAppRoleClinicApprovals
        Return Table(Of AppUserAppRoleClinicApproval).Where(Function(a) (Not AppUserID.HasValue OrElse a.AppUserID = AppUserID.Value) AndAlso
                                                                (Not LocalAgencyID.HasValue OrElse a.LocalAgencyID = LocalAgencyID.Value) AndAlso
                                                                (Not ClinicID.HasValue OrElse a.ClinicID = ClinicID.Value))
    End Function

    Public Sub DeleteAppUserAppRoleClinicApprovals(AppUserAppRoleClinicApprovalIDs As List(Of Integer)) Implements ISecurityDataService.DeleteAppUserAppRoleClinicApprovals
        AppUserAppRoleClinicApprovalIDs.ForEach(Sub(id) Table(Of AppUserAppRoleClinicApproval).Remove(id))
    End Sub

    Public Function GetAppRoletoStaffTrainingTypes() As List(Of AppRoletoStaffTrainingType) Implements ISecurityDataService.GetAppRoletoStaffTrainingTypes
        Return Table(Of AppRoletoStaffTrainingType).All()
    End Function

    Public Function SaveAppRoletoStaffTrainingType(AppRoletoStaffTrainingType As AppRoletoStaffTrainingType) As Integer Implements ISecurityDataService.SaveAppRoletoStaffTrainingType
        Return Table(Of AppRoletoStaffTrainingType).Save(AppRoletoStaffTrainingType)
    End Function

    Public Sub DeleteAppRoletoStaffTrainingType(ID As Integer) Implements ISecurityDataService.DeleteAppRoletoStaffTrainingType
        Table(Of AppRoletoStaffTrainingType).Remove(ID)
    End Sub


    Public Function GetAppUsersByAppPermission(AppPermissionID As Integer) As List(Of AppUser) Implements ISecurityDataService.GetAppUsersByAppPermission
        Return Table(Of AppUser).Where(Function(u) GetAppPermissionsByAppUserID(u.ID).Any(Function(p) p.ID = AppPermissionID))
    End Function

    Public Function GetStaffTrainingTypes() As List(Of StaffTrainingType) Implements ISecurityDataService.GetStaffTrainingTypes
        Return Table(Of StaffTrainingType).All()
    End Function

    Public Function SaveStaffTrainingType(StaffTrainingType As StaffTrainingType) As Integer Implements ISecurityDataService.SaveStaffTrainingType
        Return Table(Of StaffTrainingType).Save(StaffTrainingType)
    End Function

    Public Function GetStaffTrainingHistories() As List(Of StaffTrainingHistory) Implements ISecurityDataService.GetStaffTrainingHistories
        Return Table(Of StaffTrainingHistory).All()
    End Function

    Public Function SaveStaffTrainingHistory(StaffTrainingHistory As StaffTrainingHistory) As Integer Implements ISecurityDataService.SaveStaffTrainingHistory
        Return Table(Of StaffTrainingHistory).Save(StaffTrainingHistory)
    End Function

    Public Function GetStaffEducationsByAppUserID(AppUserID As Integer) As List(Of StaffEducation) Implements ISecurityDataService.GetStaffEducationsByAppUserID
        Return Table(Of StaffEducation).Where(Function(e) e.AppUserID = AppUserID)
    End Function

    Public Function SaveStaffEducation(StaffEducation As StaffEducation) As StaffEducation Implements ISecurityDataService.SaveStaffEducation
        Table(Of StaffEducation).Save(StaffEducation)
        Return StaffEducation
    End Function

    Public Function DeleteStaffEducation(ID As Integer) As Boolean Implements ISecurityDataService.DeleteStaffEducation
        Return Table(Of StaffEducation).Remove(ID)
    End Function

    Public Function GetAppUserAppRoleClinicApprovalByID(ID As Integer) As AppUserAppRoleClinicApproval Implements ISecurityDataService.GetAppUserAppRoleClinicApprovalByID
        Return Table(Of AppUserAppRoleClinicApproval).Find(ID)
    End Function

    Public Function SaveAppUserAppRoleClinicApprovals(Approvals As List(Of AppUserAppRoleClinicApproval)) As List(Of UpdateRecordStatusMessage) Implements ISecurityDataService.SaveAppUserAppRoleClinicApprovals
        Return Approvals.Select(Function(a)
                                     If a.AppUserID = 0 OrElse a.AppRoleID = 0 Then Return New UpdateRecordStatusMessage With {.Success = False, .StatusMessage = "Not saved", .StatusMessageDetails = "The role approval names no user or no role."}
                                     Return New UpdateRecordStatusMessage With {.Success = True, .RecordId = Table(Of AppUserAppRoleClinicApproval).Save(a), .StatusMessage = "Saved"}
                                 End Function).ToList()
    End Function

    Public Function SaveAppRole(AppRole As AppRole) As Integer Implements ISecurityDataService.SaveAppRole
        Return Table(Of AppRole).Save(AppRole)
    End Function

    Public Function GetAppUserToFamilyByAppUserID(AppUserID As Integer) As Integer Implements ISecurityDataService.GetAppUserToFamilyByAppUserID
        Return Table(Of AppUserToFamily).Where(Function(l) l.AppUserID = AppUserID).Select(Function(l) l.FamilyID).FirstOrDefault()
    End Function

    Public Function GetExternalUserProfile(UserName As String) As UserProfileResponse Implements ISecurityDataService.GetExternalUserProfile
        Dim user = UserNamed(UserName)
        If user Is Nothing Then Return Nothing
        Return New UserProfileResponse With {.UserName = user.UserName, .GUID = user.GUID, .IsActive = user.IsActive,
                                             .FirstName = If(user.Person Is Nothing, Nothing, user.Person.FirstName),
                                             .LastName = If(user.Person Is Nothing, Nothing, user.Person.LastName),
                                             .EmailAddress = If(user.Person Is Nothing, Nothing, user.Person.EmailAddress)}
    End Function

End Class
