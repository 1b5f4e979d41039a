Imports System.Security.Cryptography
Imports System.Text

Namespace Tormevo.Model

    ''' <summary>
    ''' Sign-in, work locations and permissions of the app user, through the security data service.
    ''' </summary>
    Partial Public Class AppUser

        ''' <summary>What a sign-in, security-question check or password change came to.</summary>
        Public Enum ReturnCode
            Success
            UserDoesNotExists
            UserDoesNotExist
            GUIDNotFound
            NewlyCreatedAccount
            InvalidPassword
            AccountIsLockedOut
            AccountLockedOut
            AccountLockoutWaitTime
            LastAccessWaitPeriod
            AccountDeactivated
            FirstTimeLogin
            GracePeriodLogin
            InitialUse
            PasswordReset
            ChangePasswordNotice
            PasswordExpiryNotice
            GoodPasswordNearingExpiration
            PasswordAging
            SecurityQuestionMatch
            InvalidSecurityQuestion
            PasswordIsRepeatedForUniquePeroid
            PasswordHasBeenUsedBefore
        End Enum

        ''' <summary>AppUserTypeID values.</summary>
        Public Enum AppUserType
            Analyst = 1
            Vendor = 2
            ExternalVendor = 3
            Participant = 4
        End Enum

        ''' <summary>Days before expiry from which a sign-in gets the password expiry notice.</summary>
        Private Const PasswordExpiryNoticeDays As Integer = 7

        Private Shared s_SecurityConfiguration As SecurityConfiguration

        ''' <summary>The level the signed-in user works at (state, local agency or clinic).</summary>
        Public Shared Property LocationContext As LocationContext

        ''' <summary>The signed-in user's permissions, loaded at sign-in.</summary>
        Public Shared Property AppUserPermissions As New List(Of AppPermission)

        ''' <summary>The security rules (lock-out, time-out, password rules), read once from the server.</summary>
        Public Shared ReadOnly Property SecurityConfiguration As SecurityConfiguration
            Get
                If s_SecurityConfiguration Is Nothing Then s_SecurityConfiguration = DataServicesFactory.GetSecurityDataservice().GetSecurityConfiguration()
                Return s_SecurityConfiguration
            End Get
        End Property

        Public Property DefaultStateAgencyID As Integer?
        Public Property DefaultLocalAgencyID As Integer?
        Public Property DefaultStateAgency As StateAgency
        Public Property DefaultLocalAgency As LocalAgency
        Public Property DefaultClinic As Clinic
        Public Property PersonID As Integer?
        Public Property EmailAddress As String
        Public Property LockedDate As Date?
        Public Property ResetPasswordID As String
        Public Property ResetPasswordExpiryDate As Date?
        Public Property ForceInternalAuthentication As Boolean
        Public Property WICTasks As WICTask

        ''' <summary>The work locations the user may choose, and the IDs of those assigned to the user directly.</summary>
        Public Property Clinics As List(Of Clinic)
        Public Property LocalAgencies As List(Of LocalAgency)
        Public Property StateAgencies As List(Of StateAgency)
        Public Property SpecialAccessStateAgencyIDs As List(Of Integer)
        Public Property ClinicNames As List(Of Clinic)
        Public Property LocalAgencyNames As List(Of LocalAgency)
        Public Property StateAgencyNames As List(Of StateAgency)

        Public ReadOnly Property FullName As String
            Get
                If Person IsNot Nothing Then Return (Person.FirstName & " " & Person.LastName).Trim()
                Return (FirstName & " " & LastName).Trim()
            End Get
        End Property

#Region " Users "

        Public Shared Function GetUser(ID As Integer) As AppUser
            Return DataServicesFactory.GetSecurityDataservice().GetUser(ID)
        End Function

        Public Shared Function GetUserByUserName(UserName As String) As AppUser
            Return DataServicesFactory.GetSecurityDataservice().GetUserByUserName(UserName)
        End Function

        ''' <summary>The full name of that user; empty when there is none.</summary>
        Public Shared Function GetFullName(ID As Integer) As String
            Dim user As AppUser = GetUser(ID)
            Return If(user Is Nothing, String.Empty, user.FullName)
        End Function

        ''' <summary>The users the filter finds; only the page it asks for (ordered by its sort fields) when it sets a record count.</summary>
        Public Shared Function GetUsersByCriteria(Filter As AppUserSearchFilter) As List(Of AppUser)
            Dim rows As IEnumerable(Of AppUser) = DataServicesFactory.GetSecurityDataservice().GetUsersByCriteria(Filter)
            If Filter.TakeRecordCount <= 0 Then Return rows.ToList()
            Dim sorted As IOrderedEnumerable(Of AppUser) = Nothing
            For Each field In If(Filter.SortFields, New List(Of SortDescription))
                Dim prop = GetType(AppUser).GetProperty(field.FieldName)
                If prop Is Nothing Then Continue For
                Dim key As Func(Of AppUser, Object) = Function(r) prop.GetValue(r)
                Dim descending As Boolean = field.Direction = ListSortDirection.Descending
                If sorted Is Nothing Then
                    sorted = If(descending, rows.OrderByDescending(key), rows.OrderBy(key))
                Else
                    sorted = If(descending, sorted.ThenByDescending(key), sorted.ThenBy(key))
                End If
            Next
            Return If(sorted, rows).Skip(Filter.StartRecord).Take(Filter.TakeRecordCount).ToList()
        End Function

        ''' <summary>How many users the filter finds, whatever page it asks for.</summary>
        Public Shared Function GetUserCountByCriteria(Filter As AppUserSearchFilter) As Integer
            Return DataServicesFactory.GetSecurityDataservice().GetUsersByCriteria(Filter).Count
        End Function

        ''' <summary>The active staff users.</summary>
        Public Shared Function GetWICStaff() As List(Of AppUser)
            Return GetUsersByCriteria(New AppUserSearchFilter With {.ActiveUsersOnly = True, .ManageableAppUserTypeIDs = New List(Of Integer) From {CInt(AppUserType.Analyst)}})
        End Function

        Public Shared Function GetAppUserRolesForUser(AppUserID As Integer) As List(Of AppRole)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserRolesForUser(AppUserID)
        End Function

        ''' <summary>
        ''' True when the user exists (AppUserTypeID then holds the user's type), so the password must be
        ''' checked here; False for an unknown user.
        ''' </summary>
        Public Shared Function GetAppUserTypeByUserName(UserName As String, ByRef AppUserTypeID As Integer) As Boolean
            Dim user As AppUser = GetUserByUserName(UserName)
            If user Is Nothing Then Return False
            AppUserTypeID = user.AppUserTypeID
            Return True
        End Function

#End Region

#Region " Sign-in "

        ''' <summary>The stored form of a password: MD5 of the lower-case user name and the password, in base 64.</summary>
        Public Shared Function HashPassword(UserName As String, Password As String) As String
            Using md5Hasher As New MD5CryptoServiceProvider()
                Return Convert.ToBase64String(md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(UserName.ToLower() & Password)))
            End Using
        End Function

        ''' <summary>
        ''' Checks the user name and password against the stored user, counting failed attempts and locking
        ''' the account after SecurityConfiguration.MaximumFailedAttempts of them. On success the user is
        ''' signed in (LoggedInUser, permissions, work locations).
        ''' </summary>
        Public Shared Function AuthenticateUser(UserName As String, Password As String, ByRef Result As ReturnCode, ByRef LocationStatus As AssociatedLocationStatus, ByRef NeedsInternalLogin As Boolean, ByRef ErrorMessage As String) As AppUser
            NeedsInternalLogin = False
            ErrorMessage = String.Empty
            Dim user As AppUser = GetUserByUserName(UserName)
            If user Is Nothing Then
                Result = ReturnCode.UserDoesNotExists
                Return Nothing
            End If
            Result = CheckAccount(user)
            If Result <> ReturnCode.Success Then Return user

            If Not String.Equals(user.Password, HashPassword(user.UserName, Password)) Then
                Result = RecordFailedAttempt(user, ReturnCode.InvalidPassword, ReturnCode.AccountIsLockedOut)
                Return user
            End If

            Result = SignIn(user, LocationStatus)
            If user.IsPasswordReset Then
                Result = ReturnCode.FirstTimeLogin
            ElseIf user.PasswordExpiryDate.HasValue AndAlso user.PasswordExpiryDate.Value.Date <= Date.Today Then
                Result = ReturnCode.ChangePasswordNotice
            ElseIf user.PasswordExpiryDate.HasValue AndAlso user.PasswordExpiryDate.Value.Date <= Date.Today.AddDays(PasswordExpiryNoticeDays) Then
                Result = ReturnCode.PasswordExpiryNotice
            End If
            Return user
        End Function

        ''' <summary>
        ''' Signs in the user of that user name by the answer to the security question, counting failed
        ''' answers like failed passwords.
        ''' </summary>
        Public Shared Function AuthenticateUserBySecurityQuestion(UserName As String, Answer As String, ByRef Result As ReturnCode, ByRef LocationStatus As AssociatedLocationStatus) As AppUser
            Dim user As AppUser = GetUserByUserName(UserName)
            If user Is Nothing Then
                Result = ReturnCode.UserDoesNotExist
                Return Nothing
            End If
            Result = CheckAccount(user)
            If Result = ReturnCode.AccountIsLockedOut Then Result = ReturnCode.AccountLockedOut
            If Result = ReturnCode.LastAccessWaitPeriod Then Result = ReturnCode.AccountLockoutWaitTime
            If Result <> ReturnCode.Success Then Return user

            If String.IsNullOrEmpty(Answer) OrElse Not String.Equals(user.SecurityQuestionAnswer, Answer.Trim(), StringComparison.OrdinalIgnoreCase) Then
                Result = RecordFailedAttempt(user, ReturnCode.InvalidSecurityQuestion, ReturnCode.AccountLockedOut)
                Return user
            End If

            SignIn(user, LocationStatus)
            If user.IsPasswordReset Then
                Result = ReturnCode.PasswordReset
            ElseIf user.PasswordExpiryDate.HasValue AndAlso user.PasswordExpiryDate.Value.Date <= Date.Today.AddDays(PasswordExpiryNoticeDays) Then
                Result = ReturnCode.GoodPasswordNearingExpiration
            Else
                Result = ReturnCode.SecurityQuestionMatch
            End If
            Return user
        End Function

        ''' <summary>
        ''' Signs in the user the OIDC provider vouched for, by GUID (then e-mail). FirstName and LastName are
        ''' the provider's names: the sign-in screen keeps them itself (its sign-up form saves a new user with
        ''' them), and a signed-in user's name is the stored one.
        ''' </summary>
        Public Shared Function LookupUser(GUID As String, Email As String, FirstName As String, LastName As String, ByRef Result As ReturnCode) As AppUser
            Dim user As AppUser = DataServicesFactory.GetSecurityDataservice().GetUserByGUID(GUID, Email)
            If user Is Nothing Then
                Result = ReturnCode.GUIDNotFound
                Return Nothing
            End If
            Result = CheckAccount(user)
            If Result = ReturnCode.AccountDeactivated AndAlso user.InactiveDate <> Date.MinValue AndAlso Not user.LastLoginDate.HasValue Then Result = ReturnCode.NewlyCreatedAccount
            If Result <> ReturnCode.Success Then Return user
            SignIn(user, Nothing)
            Return user
        End Function

        ''' <summary>Signs in the user whom the Phalcon link names (already signed in there).</summary>
        Public Shared Function PhalconUrlAuthentication(UserName As String, ByRef Result As ReturnCode, ByRef LocationStatus As AssociatedLocationStatus) As AppUser
            Dim user As AppUser = GetUserByUserName(UserName)
            If user Is Nothing Then
                Result = ReturnCode.UserDoesNotExists
                Return Nothing
            End If
            Result = CheckAccount(user)
            If Result = ReturnCode.Success Then Result = SignIn(user, LocationStatus)
            Return user
        End Function

        ''' <summary>Deactivated, past its end date, or locked and still inside the wait period: the account may not sign in.</summary>
        Private Shared Function CheckAccount(User As AppUser) As ReturnCode
            If Not User.IsActive OrElse User.IsArchived OrElse (User.EndDate <> Date.MinValue AndAlso User.EndDate < Date.Today) Then Return ReturnCode.AccountDeactivated
            If User.IsAccountLocked Then
                If User.LastLoginDate.HasValue AndAlso Date.Now < User.LastLoginDate.Value.AddMinutes(SecurityConfiguration.ReattemptWaitPeriodInMinutes) Then Return ReturnCode.LastAccessWaitPeriod
                User.IsAccountLocked = False
                User.FailedAttempts = 0
                User.LockedDate = Nothing
            End If
            Return ReturnCode.Success
        End Function

        Private Shared Function RecordFailedAttempt(User As AppUser, Failed As ReturnCode, LockedOut As ReturnCode) As ReturnCode
            User.FailedAttempts += 1
            User.LastLoginDate = Date.Now
            If User.FailedAttempts >= SecurityConfiguration.MaximumFailedAttempts Then
                User.IsAccountLocked = True
                User.LockedDate = Date.Now
            End If
            DataServicesFactory.GetSecurityDataservice().SaveAppUser(User)
            Return If(User.IsAccountLocked, LockedOut, Failed)
        End Function

        ''' <summary>Makes the user the signed-in one: clears failed attempts, loads permissions and work locations.</summary>
        Private Shared Function SignIn(User As AppUser, ByRef LocationStatus As AssociatedLocationStatus) As ReturnCode
            User.FailedAttempts = 0
            User.LastLoginDate = Date.Now
            DataServicesFactory.GetSecurityDataservice().SaveAppUser(User)
            LoggedInUser = User
            AppUserPermissions = DataServicesFactory.GetSecurityDataservice().GetAppPermissionsByAppUserID(User.ID)
            Dim locations = GetLoggedInUserLocations(User.ID, True)
            User.Clinics = locations.Item1
            User.LocalAgencies = locations.Item2
            User.StateAgencies = locations.Item3
            User.SpecialAccessStateAgencyIDs = locations.Item6
            User.DefaultClinic = User.Clinics.FirstOrDefault(Function(c) c.ID = User.DefaultClinicID.GetValueOrDefault())
            User.DefaultLocalAgency = User.LocalAgencies.FirstOrDefault(Function(l) l.ID = User.DefaultLocalAgencyID.GetValueOrDefault())
            User.DefaultStateAgency = User.StateAgencies.FirstOrDefault(Function(s) s.ID = User.DefaultStateAgencyID.GetValueOrDefault())
            Dim count As Integer = locations.Item4.Count + locations.Item5.Count + locations.Item6.Count
            ' A user with one location works there whether or not it is saved as the default
            ' (GetWorkLocation takes it), so the sign-in goes on to it as for a default one.
            If count = 0 Then
                LocationStatus = AssociatedLocationStatus.NoLocationsAssociated
            ElseIf count > 1 Then
                LocationStatus = AssociatedLocationStatus.MULTIPLE_ASSOCIATED_LOCATIONS
            Else
                LocationStatus = AssociatedLocationStatus.ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT
            End If
            Return ReturnCode.Success
        End Function

        Public Sub LogOut()
            LoggedInUser = Nothing
            AppUserPermissions = New List(Of AppPermission)
            SelectedClinicLocation = Nothing
            SelectedLocalAgency = Nothing
            SelectedStateAgency = Nothing
        End Sub

        ''' <summary>
        ''' Sets a new password and security answer when the password meets the rules of SecurityConfiguration
        ''' and differs from the current one.
        ''' </summary>
        Public Sub SavePasswordChange(AppUserID As Integer, NewPassword As String, SecurityQuestionID As Integer, SecurityQuestionAnswer As String, ByRef Result As ReturnCode)
            Dim user As AppUser = If(AppUserID = ID, Me, GetUser(AppUserID))
            If Not MeetsPasswordRules(NewPassword) Then
                Result = ReturnCode.PasswordIsRepeatedForUniquePeroid
                Return
            End If
            Dim hash As String = HashPassword(user.UserName, NewPassword)
            If String.Equals(hash, user.Password) Then
                Result = ReturnCode.PasswordHasBeenUsedBefore
                Return
            End If
            user.Password = hash
            user.SecurityQuestionID = SecurityQuestionID
            user.SecurityQuestionAnswer = SecurityQuestionAnswer
            user.IsPasswordReset = False
            user.PasswordExpiryDate = Date.Today.AddDays(SecurityConfiguration.PasswordExpiryInDays)
            DataServicesFactory.GetSecurityDataservice().SaveAppUser(user)
            Result = ReturnCode.Success
        End Sub

        Private Shared Function MeetsPasswordRules(Password As String) As Boolean
            Dim config As SecurityConfiguration = SecurityConfiguration
            If String.IsNullOrEmpty(Password) Then Return False
            Return Password.Length >= config.PasswordMinimumCharacters AndAlso
                (config.PasswordMaximumCharacters = 0 OrElse Password.Length <= config.PasswordMaximumCharacters) AndAlso
                Password.Count(AddressOf Char.IsUpper) >= config.PasswordMinimumUppercase AndAlso
                Password.Count(AddressOf Char.IsDigit) >= config.PasswordMinimumNumeric AndAlso
                Password.Count(Function(c) Not Char.IsLetterOrDigit(c)) >= config.PasswordMinimumSpecial
        End Function

#End Region

#Region " Work locations "

        ''' <summary>
        ''' Every location the user may work at, and the IDs of those assigned directly: Item1-3 clinics, local
        ''' agencies and state agencies; Item4-6 the directly assigned clinic, local agency and state agency IDs.
        ''' A state assignment brings its local agencies and their clinics, a local agency its clinics.
        ''' Every caller passes IncludeInactive True: inactive locations are listed too.
        ''' </summary>
        Public Shared Function GetLoggedInUserLocations(AppUserID As Integer, IncludeInactive As Boolean) As Tuple(Of List(Of Clinic), List(Of LocalAgency), List(Of StateAgency), List(Of Integer), List(Of Integer), List(Of Integer))
            Dim roles As List(Of AppUserAppRoleClinic) = DataServicesFactory.GetSecurityDataservice().GetAllAppUserAppRoleClinicByAppUserID(AppUserID)
            Dim clinicIDs = roles.Where(Function(r) r.ClinicID.HasValue).Select(Function(r) r.ClinicID.Value).Distinct().ToList()
            Dim localIDs = roles.Where(Function(r) r.LocalAgencyID.HasValue AndAlso Not r.ClinicID.HasValue).Select(Function(r) r.LocalAgencyID.Value).Distinct().ToList()
            Dim stateIDs = roles.Where(Function(r) r.StateAgencyID.HasValue AndAlso Not r.LocalAgencyID.HasValue AndAlso Not r.ClinicID.HasValue).Select(Function(r) r.StateAgencyID.Value).Distinct().ToList()

            Dim clinics As New List(Of Clinic), locals As New List(Of LocalAgency), states As New List(Of StateAgency)
            For Each state In DataServicesFactory.GetCommonDataservice().GetStateAgencies()
                Dim wholeState As Boolean = stateIDs.Contains(state.ID)
                For Each local In If(state.LocalAgencies, New List(Of LocalAgency))
                    Dim wholeAgency As Boolean = wholeState OrElse localIDs.Contains(local.ID)
                    Dim agencyClinics = If(local.Clinics, New List(Of Clinic)).Where(Function(c) wholeAgency OrElse clinicIDs.Contains(c.ID)).ToList()
                    If wholeAgency OrElse agencyClinics.Any() Then locals.Add(local)
                    clinics.AddRange(agencyClinics)
                Next
                If wholeState OrElse locals.Any(Function(l) l.StateAgencyID = state.ID) Then states.Add(state)
            Next
            Return Tuple.Create(clinics, locals, states, clinicIDs, localIDs, stateIDs)
        End Function

        ''' <summary>Fills the given lists with the user's work locations and directly assigned location IDs.</summary>
        Public Shared Sub GetWorkLocationListsForUser(AppUserID As Integer, ByRef Clinics As List(Of Clinic), ByRef LocalAgencies As List(Of LocalAgency), ByRef StateAgencies As List(Of StateAgency), IncludeInactive As Boolean, ByRef ClinicIDs As List(Of Integer), ByRef LocalAgencyIDs As List(Of Integer), ByRef StateAgencyIDs As List(Of Integer))
            Dim locations = GetLoggedInUserLocations(AppUserID, IncludeInactive)
            Clinics = locations.Item1
            LocalAgencies = locations.Item2
            StateAgencies = locations.Item3
            ClinicIDs = locations.Item4
            LocalAgencyIDs = locations.Item5
            StateAgencyIDs = locations.Item6
        End Sub

        ''' <summary>
        ''' Selects the signed-in user's default work location and its level; with no default, the one
        ''' location assigned to the user (a clinic, a local agency or a state agency).
        ''' </summary>
        Public Shared Sub GetWorkLocation()
            Dim user As AppUser = LoggedInUser
            Dim defaultClinic As Clinic = user.DefaultClinic
            Dim defaultLocal As LocalAgency = user.DefaultLocalAgency
            Dim defaultState As StateAgency = user.DefaultStateAgency
            If defaultClinic Is Nothing AndAlso defaultLocal Is Nothing AndAlso defaultState Is Nothing Then
                Dim locations = GetLoggedInUserLocations(user.ID, True)
                If locations.Item4.Count + locations.Item5.Count + locations.Item6.Count = 1 Then
                    defaultClinic = user.Clinics.FirstOrDefault(Function(c) locations.Item4.Contains(c.ID))
                    defaultLocal = user.LocalAgencies.FirstOrDefault(Function(l) locations.Item5.Contains(l.ID))
                    defaultState = user.StateAgencies.FirstOrDefault(Function(s) locations.Item6.Contains(s.ID))
                End If
            End If
            If defaultClinic IsNot Nothing Then
                Dim local As LocalAgency = user.LocalAgencies.FirstOrDefault(Function(l) l.ID = defaultClinic.LocalAgencyID)
                user.SetSelectedWorkLocation(defaultClinic, local, If(local Is Nothing, Nothing, user.StateAgencies.FirstOrDefault(Function(s) s.ID = local.StateAgencyID)))
                LocationContext = LocationContext.Clinic
            ElseIf defaultLocal IsNot Nothing Then
                user.SetSelectedWorkLocation(Nothing, defaultLocal, user.StateAgencies.FirstOrDefault(Function(s) s.ID = defaultLocal.StateAgencyID))
                LocationContext = LocationContext.Local
            ElseIf defaultState IsNot Nothing Then
                user.SetSelectedWorkLocation(Nothing, Nothing, defaultState)
                LocationContext = LocationContext.State
            End If
        End Sub

        Public Sub SetSelectedWorkLocation(Clinic As Clinic, LocalAgency As LocalAgency, StateAgency As StateAgency)
            SelectedClinicLocation = Clinic
            SelectedLocalAgency = LocalAgency
            SelectedStateAgency = StateAgency
            If Model.Clinic.Current Is Nothing OrElse Clinic IsNot Nothing Then Model.Clinic.Current = Clinic
        End Sub

        Public Sub SetAppUserLocationType(Context As LocationContext)
            LocationContext = Context
        End Sub

        ''' <summary>The ID of the state agency the user works in: the selected one, else that of the selected local agency.</summary>
        Public Shared Function GetStateAgencyID() As Integer
            If SelectedStateAgency IsNot Nothing Then Return SelectedStateAgency.ID
            If SelectedLocalAgency IsNot Nothing Then Return SelectedLocalAgency.StateAgencyID
            If SelectedClinicLocation IsNot Nothing AndAlso SelectedClinicLocation.LocalAgency IsNot Nothing Then Return SelectedClinicLocation.LocalAgency.StateAgencyID
            Return If(LoggedInUser?.DefaultStateAgencyID, 0)
        End Function

        ''' <summary>Saves the user's default work location (one level set, the others Nothing).</summary>
        Public Sub AddOrUpdateUserDefaultLocation(StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?)
            DefaultStateAgencyID = StateAgencyID
            DefaultLocalAgencyID = LocalAgencyID
            DefaultClinicID = ClinicID
            DefaultStateAgency = StateAgencies?.FirstOrDefault(Function(s) s.ID = StateAgencyID.GetValueOrDefault())
            DefaultLocalAgency = LocalAgencies?.FirstOrDefault(Function(l) l.ID = LocalAgencyID.GetValueOrDefault())
            DefaultClinic = Clinics?.FirstOrDefault(Function(c) c.ID = ClinicID.GetValueOrDefault())
            DataServicesFactory.GetSecurityDataservice().SaveAppUser(Me)
        End Sub

        ''' <summary>Reloads the user's permissions and work locations after the user's own roles changed.</summary>
        Public Sub UpdateAppUserRolesClinic()
            AppUserPermissions = DataServicesFactory.GetSecurityDataservice().GetAppPermissionsByAppUserID(ID)
            Dim locations = GetLoggedInUserLocations(ID, True)
            Clinics = locations.Item1
            LocalAgencies = locations.Item2
            StateAgencies = locations.Item3
            SpecialAccessStateAgencyIDs = locations.Item6
        End Sub

        Public Sub AssignClinicsList(Clinics As List(Of Clinic))
            Me.Clinics = Clinics
        End Sub

        Public Sub AssignLocaAgencyList(LocalAgencies As List(Of LocalAgency))
            Me.LocalAgencies = LocalAgencies
        End Sub

        Public Sub AssignStateAgencyList(StateAgencies As List(Of StateAgency))
            Me.StateAgencies = StateAgencies
        End Sub

        Public Sub AssignSpecialAccessStateAgencyIDsList(StateAgencyIDs As List(Of Integer))
            SpecialAccessStateAgencyIDs = StateAgencyIDs
        End Sub

        Public Sub AssignLocationNamesList(Clinics As List(Of Clinic), LocalAgencies As List(Of LocalAgency), StateAgencies As List(Of StateAgency))
            ClinicNames = Clinics
            LocalAgencyNames = LocalAgencies
            StateAgencyNames = StateAgencies
        End Sub

        ''' <summary>
        ''' The local agencies the user may pick for vendor work: with ViewAll every local agency of the
        ''' user's state agencies, else the user's own; HideUnassigned drops agencies without clinics.
        ''' </summary>
        Public Function GetVendorAvailableLocalAgencies(ViewAll As Boolean, HideUnassigned As Boolean?) As List(Of LocalAgency)
            Dim agencies As IEnumerable(Of LocalAgency) = If(ViewAll, StateAgencies.SelectMany(Function(s) If(s.LocalAgencies, New List(Of LocalAgency))), LocalAgencies)
            If HideUnassigned.GetValueOrDefault() Then agencies = agencies.Where(Function(l) l.Clinics IsNot Nothing AndAlso l.Clinics.Any())
            Return agencies.ToList()
        End Function

        Public Function GetVendorAvailableLocalAgencyIDs(ViewAll As Boolean) As List(Of Integer)
            Return GetVendorAvailableLocalAgencies(ViewAll, Nothing).Select(Function(l) l.ID).ToList()
        End Function

        ''' <summary>The clinics of GetVendorAvailableLocalAgencies (all of them with ViewAll, else the user's own).</summary>
        Public Function GetVendorAvailableLocalClinics(ViewAll As Boolean, HideUnassigned As Boolean?) As List(Of Clinic)
            If Not ViewAll Then Return Clinics
            Return GetVendorAvailableLocalAgencies(ViewAll, HideUnassigned).SelectMany(Function(l) If(l.Clinics, New List(Of Clinic))).ToList()
        End Function

#End Region

#Region " Permissions "

        ''' <summary>The signed-in user's access level for that permission: 0 none, 1 view, 2 update.</summary>
        Public Shared Function GetAccessLevelByAppPermissionCode(PermissionCode As Integer) As Integer
            Return AppUserPermissions.Where(Function(p) p.PermissionCode = PermissionCode).Select(Function(p) p.AccessLevel).DefaultIfEmpty(0).Max()
        End Function

        Public Shared Function GetAllowLockedFieldOverrideByAppPermissionCode(PermissionCode As Integer) As Boolean
            Return AppUserPermissions.Any(Function(p) p.PermissionCode = PermissionCode AndAlso p.AllowLockedFieldOverride)
        End Function

        ''' <summary>The clinics where the user holds a role that grants that permission.</summary>
        Public Shared Function GetClinicIDsByAppUserAppPermissionCode(AppUserID As Integer, PermissionCode As Integer) As List(Of Integer)
            Dim locations = LocationsWithPermission(AppUserID, PermissionCode)
            Return locations.Item1.Select(Function(c) c.ID).ToList()
        End Function

        Public Shared Function GetLocalAgenciesByAppUserAppPermissionCode(AppUserID As Integer, PermissionCode As Integer) As List(Of LocalAgency)
            Return LocationsWithPermission(AppUserID, PermissionCode).Item2
        End Function

        Public Shared Function GetLocalAgencyIDsByAppUserAppPermissionCode(AppUserID As Integer, PermissionCode As Integer) As List(Of Integer)
            Return GetLocalAgenciesByAppUserAppPermissionCode(AppUserID, PermissionCode).Select(Function(l) l.ID).ToList()
        End Function

        Public Shared Function GetStateAgenciesByAppUserAppPermissionCode(AppUserID As Integer, PermissionCode As Integer) As List(Of StateAgency)
            Return LocationsWithPermission(AppUserID, PermissionCode).Item3
        End Function

        ''' <summary>The user's locations reached through the role assignments whose role grants that permission.</summary>
        Private Shared Function LocationsWithPermission(AppUserID As Integer, PermissionCode As Integer) As Tuple(Of List(Of Clinic), List(Of LocalAgency), List(Of StateAgency))
            Dim svc As ISecurityDataService = DataServicesFactory.GetSecurityDataservice()
            Dim roleIDs = svc.GetAppUserRolesForUser(AppUserID).Where(Function(r) r.AppPermissions IsNot Nothing AndAlso r.AppPermissions.Any(Function(p) p.PermissionCode = PermissionCode)).Select(Function(r) r.ID).ToList()
            Dim rows = svc.GetAllAppUserAppRoleClinicByAppUserID(AppUserID).Where(Function(r) roleIDs.Contains(r.AppRoleID)).ToList()
            Dim locations = GetLoggedInUserLocations(AppUserID, True)
            Dim clinics = locations.Item1.Where(Function(c) rows.Any(Function(r) r.ClinicID = c.ID OrElse (Not r.ClinicID.HasValue AndAlso (r.LocalAgencyID = c.LocalAgencyID OrElse (Not r.LocalAgencyID.HasValue AndAlso r.StateAgencyID = c.LocalAgency?.StateAgencyID))))).ToList()
            Dim locals = locations.Item2.Where(Function(l) rows.Any(Function(r) Not r.ClinicID.HasValue AndAlso (r.LocalAgencyID = l.ID OrElse (Not r.LocalAgencyID.HasValue AndAlso r.StateAgencyID = l.StateAgencyID)))).ToList()
            Dim states = locations.Item3.Where(Function(s) rows.Any(Function(r) Not r.ClinicID.HasValue AndAlso Not r.LocalAgencyID.HasValue AndAlso r.StateAgencyID = s.ID)).ToList()
            Return Tuple.Create(clinics, locals, states)
        End Function

#End Region

    End Class

End Namespace
