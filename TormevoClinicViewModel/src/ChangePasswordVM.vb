Imports Tormevo.Model
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Security.Cryptography
Imports System.Text
Imports System.Configuration
Imports Tormevo.Framework.EventAggregatorService
''' <summary>
''' Drives the change-password screen. On construction it chooses one of three ways to change the
''' password: in the app, through an external URL, or by following manual instructions. For the
''' in-app way it also fills in the rules text and the security questions and clears the entry
''' fields. Field setters record per-field validation errors as the user types. OnChangePassword
''' reruns every required-field check, verifies the current password against the stored hash unless
''' ForgotPassword is set, saves through AppUser.SavePasswordChange and then routes the user through
''' DoNavigate. The constructor used sets m_ForcePasswordChange, m_CanPublishNavigateBack and the
''' location status, and these flags decide where Save and Cancel navigate by publishing events on
''' EventService.
''' </summary>
Public Class ChangePasswordVM
#Region " Declarations "
    Inherits ViewModelBase
    ''' <summary>
    ''' Starts as True, and nothing in this class reads it except the IsLoggedIn getter.
    ''' </summary>
    Private m_IsLoggedIn As Boolean = True
    Private m_CurrentPassword As String = String.Empty
    Private m_NewPassword As String = String.Empty
    Private m_ConfirmPassword As String = String.Empty
    Private m_CanCancel As Boolean
    Private m_NextPage As String
    Private m_AssociatedLocationStatus As AssociatedLocationStatus
    ''' <summary>
    ''' Holds the rules template from the resource string with bracketed placeholders such as
    ''' [PasswordMinimumCharacters], which SetPasswordRulesMessage later fills in place.
    ''' </summary>
    Private m_PasswordRules As StringBuilder = New StringBuilder(StringTable.Security.Resources.PasswordRules)
    Private m_ForgotPassword As Boolean = False
    Private m_SelectedSecurityQuestion As SecurityQuestion
    Private m_SecurityQuestions As IList(Of SecurityQuestion)
    Private m_SecurityQuestionAnswer As String
    ''' <summary>
    ''' Filled only in the PageLoaded handler from AppUser.LoggedInUser.IsPasswordReset, so it stays
    ''' False until the page has loaded.
    ''' </summary>
    Private m_IsFirstTime As Boolean
    ''' <summary>
    ''' Only the parameterless constructor sets this to True, marking the menu-bar entry path where
    ''' Save and Cancel navigate back instead of moving on to a location or the dashboard.
    ''' </summary>
    Private m_CanPublishNavigateBack As Boolean = False
    ''' <summary>
    ''' Only the constructor taking ForcePassword = True sets this, and then Cancel returns to the
    ''' login view.
    ''' </summary>
    Private m_ForcePasswordChange As Boolean = False
    Private m_DisplayMessage As String
    Private m_PasswordChangeUrl As String
    Private m_PasswordChangeMethod As ChangePasswordVM.PasswordChangeMethodType
#End Region

#Region "Constructor "
    ''' <summary>
    ''' With ForcePassword False this constructor leaves CanCancel False, NextPage Nothing and the
    ''' location status at its default, so only the forced case records where to go next.
    ''' </summary>
    Public Sub New(ForcePassword As Boolean, AssociatedLocationsStatus As AssociatedLocationStatus)
        MyBase.New()
        Me.PageTitle = "Change Password"
        Me.ImageResource = StringTable.Security.Resources.ApplicantImageResource

        If (ForcePassword) Then
            m_ForcePasswordChange = True
            m_CanCancel = True
            m_NextPage = "SelectClinicVM"
            m_AssociatedLocationStatus = AssociatedLocationsStatus
        End If
        Initialize()
    End Sub
    ''' <summary>
    ''' Only the exact strings "Login" and "PasswordExpiryNotice" (case-sensitive) set CanCancel,
    ''' NextPage and the location status; any other value leaves them at their defaults, while
    ''' m_CanPublishNavigateBack stays False either way.
    ''' </summary>
    Public Sub New(NavigatedFrom As String, AssociatedLocationsStatus As AssociatedLocationStatus)
        MyBase.New()
        Me.PageTitle = "Change Password"
        Me.ImageResource = StringTable.Security.Resources.ApplicantImageResource

        If NavigatedFrom = "Login" Or NavigatedFrom = "PasswordExpiryNotice" Then
            m_CanCancel = True
            m_CanPublishNavigateBack = False
            m_NextPage = "SelectClinicVM"
            m_AssociatedLocationStatus = AssociatedLocationsStatus
        End If
        Initialize()
    End Sub

    ''' <summary>
    ''' Used when the page is opened from the menu bar: m_CanPublishNavigateBack = True sends Save
    ''' and Cancel back to the previous page.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_CanPublishNavigateBack = True
        m_CanCancel = True
        Me.PageTitle = "Change Password"
        Me.ImageResource = StringTable.Security.Resources.ApplicantImageResource
        Initialize()
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Used to determine if IsFirstTime Flag is Set. If IsFirstTime login this value is true, which determines to change the password
    ''' otherwise to reset the password. 
    ''' </summary>
    Public ReadOnly Property IsFirstTime() As Boolean
        Get
            Return m_IsFirstTime
        End Get
    End Property
    ''' <summary>
    ''' Represents whether User is LoggedIn or Not.
    ''' </summary>
    Public Property IsLoggedIn As Boolean
        Get
            Return m_IsLoggedIn
        End Get
        Set(value As Boolean)
            m_IsLoggedIn = value
            RaisePropertyChanged("IsLoggedIn")
        End Set
    End Property

    ''' <summary>
    ''' This property is used to check whether to validate or not for current password depending on whether current call is for change password or reset passowrd
    ''' </summary>
    ''' <value> Yes if validating current value , no if ignoring current password</value>
    ''' <returns>Yes if validating , no if ignoring</returns>
    ''' <remarks></remarks>
    Public Property ForgotPassword As Boolean
        Get
            Return m_ForgotPassword
        End Get
        Set(value As Boolean)
            m_ForgotPassword = value
            RaisePropertyChanged("ForgotPassword")
        End Set
    End Property

    Public ReadOnly Property PasswordRules() As String
        Get
            Return m_PasswordRules.ToString
        End Get
    End Property

    Public Property CurrentPassword() As String
        Get
            ' Returns the trimmed text, so the equality and hash checks in OnChangePassword ignore
            ' leading and trailing spaces.
            Return m_CurrentPassword.Trim()
        End Get
        Set(ByVal Value As String)
            m_CurrentPassword = Value

            ' When ForgotPassword is set the current password is not required, so any value clears
            ' its error, even an empty one.
            If ForgotPassword OrElse Not String.IsNullOrEmpty(Value.Trim()) Then
                ClearValidationErrors("CurrentPassword")
            Else
                AddValidationError("CurrentPassword", StringTable.Security.EmptyField.Replace("FieldName", "Current Password "), MessageType.Erratum)
            End If
            ValidationSummaryVisibilityCheck()
            ' Any edit marks the page dirty; ClearPasswordInfo and a successful save are what
            ' reset it.
            PageIsDirty = True
        End Set
    End Property

    Public Property NewPassword() As String
        Get
            ' Trimmed like ConfirmPassword, so "abc " and "abc" count as a match in
            ' OnChangePassword.
            Return m_NewPassword.Trim()
        End Get
        Set(ByVal Value As String)
            m_NewPassword = Value
            If Not String.IsNullOrEmpty(Value.Trim()) Then
                ClearValidationErrors("NewPassword")
            Else
                AddValidationError("NewPassword", StringTable.Security.EmptyField.Replace("FieldName", "New Password "), MessageType.Erratum)
            End If
            ValidationSummaryVisibilityCheck()

            PageIsDirty = True
        End Set
    End Property

    Public Property ConfirmPassword() As String
        Get
            Return m_ConfirmPassword.Trim()
        End Get
        Set(ByVal Value As String)
            m_ConfirmPassword = Value
            If Not String.IsNullOrEmpty(Value.Trim()) Then
                ClearValidationErrors("ConfirmPassword")
            Else
                AddValidationError("ConfirmPassword", StringTable.Security.EmptyField.Replace("FieldName", "Confirm Password "), MessageType.Erratum)
            End If
            ValidationSummaryVisibilityCheck()
            PageIsDirty = True
        End Set
    End Property

    Public Property SelectedSecurityQuestion As SecurityQuestion
        Get
            Return m_SelectedSecurityQuestion
        End Get
        Set(value As SecurityQuestion)
            m_SelectedSecurityQuestion = value
            RaisePropertyChanged("SelectedSecurityQuestion")
            PageIsDirty = True
        End Set
    End Property

    Public Property SecurityQuestions As IList(Of SecurityQuestion)
        Get
            Return m_SecurityQuestions
        End Get
        Set(value As IList(Of SecurityQuestion))
            m_SecurityQuestions = value
            RaisePropertyChanged("SecurityQuestions")
        End Set
    End Property

    Public Property SecurityQuestionAnswer As String
        Get
            Return m_SecurityQuestionAnswer
        End Get
        Set(value As String)
            m_SecurityQuestionAnswer = value
            ' A whitespace-only answer is trimmed to empty here and reported as a missing field.
            If Not String.IsNullOrEmpty(value.Trim()) Then
                ClearValidationErrors("SecurityQuestionAnswer")
            Else
                AddValidationError("SecurityQuestionAnswer", StringTable.Security.EmptyField.Replace("FieldName", "Security Question Answer"), MessageType.Erratum)
            End If
            ValidationSummaryVisibilityCheck()
            RaisePropertyChanged("SecurityQuestionAnswer")
            PageIsDirty = True
        End Set
    End Property

    Public ReadOnly Property CanCancel() As Boolean
        Get
            Return m_CanCancel
        End Get
    End Property

    Public ReadOnly Property NextPage() As String
        Get
            Return m_NextPage
        End Get
    End Property

    Public ReadOnly Property AssociatedLocationStatus As AssociatedLocationStatus
        Get
            Return m_AssociatedLocationStatus
        End Get
    End Property

    ''' <summary>
    ''' This property is used to display messages upon password change
    ''' </summary>
    ''' <value> Message to display </value>
    ''' <returns>String on the view</returns>
    ''' <remarks></remarks>
    Public Property DisplayMessage As String
        Get
            Return m_DisplayMessage
        End Get
        Set(value As String)
            m_DisplayMessage = value
            RaisePropertyChanged("DisplayMessage")
        End Set
    End Property

    Public Property PasswordChangeUrl As String
        Get
            Return m_PasswordChangeUrl
        End Get
        Set(value As String)
            m_PasswordChangeUrl = value
            RaisePropertyChanged("PasswordChangeUrl")
        End Set
    End Property
    Public Enum PasswordChangeMethodType
        Internal
        Manual
        Url
    End Enum

    Public Property PasswordChangeMethod As PasswordChangeMethodType
        Get
            Return m_PasswordChangeMethod
        End Get
        Set(value As PasswordChangeMethodType)
            m_PasswordChangeMethod = value
            ' The three Is...TemplateVisible properties are computed from this value, so each is
            ' notified here to let the view swap templates.
            RaisePropertyChanged("PasswordChangeMethod")
            RaisePropertyChanged("IsUrlTemplateVisible")
            RaisePropertyChanged("IsInternalTemplateVisible")
            RaisePropertyChanged("IsManualTemplateVisible")
        End Set
    End Property

    Public ReadOnly Property IsUrlTemplateVisible As Boolean
        Get
            Return PasswordChangeMethod = PasswordChangeMethodType.Url
        End Get
    End Property

    Public ReadOnly Property IsInternalTemplateVisible As Boolean
        Get
            Return PasswordChangeMethod = PasswordChangeMethodType.Internal
        End Get
    End Property

    Public ReadOnly Property IsManualTemplateVisible As Boolean
        Get
            Return PasswordChangeMethod = PasswordChangeMethodType.Manual
        End Get
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' All three constructors call this last, after their flags are set. In-app change is chosen
    ''' when the user has internal authentication and the system allows it, or when the user is
    ''' forced to internal authentication. Otherwise a non-empty PasswordChangeUrl app setting
    ''' selects the URL method, and without it the Manual method applies.
    ''' </summary>
    Public Sub Initialize()
        Dim changeMethod As PasswordChangeMethodType
        Dim passwordChangeUrlSetting = ConfigurationManager.AppSettings("PasswordChangeUrl")

        Me.HelpLink = Help.Change_Password

        'Check if Internal Authentication is enabled both at Securiy Configuration level and AppUser level

        If ((AppUser.LoggedInUser.InternalAuthentication AndAlso SystemConfiguration.Current.AllowInternalAuthentication) OrElse AppUser.LoggedInUser.ForceInternalAuthentication) Then
            changeMethod = PasswordChangeMethodType.Internal
            SetPasswordRulesMessage()
            ' Loading the security questions before ClearPasswordInfo matters: ClearPasswordInfo
            ' wipes every validation error, including one raised when GetSecurityQuestions sets an
            ' empty answer.
            GetSecurityQuestions()
            ClearPasswordInfo()

        Else
            If Not String.IsNullOrEmpty(passwordChangeUrlSetting) Then
                changeMethod = PasswordChangeMethodType.Url
                PasswordChangeUrl = passwordChangeUrlSetting
                DisplayMessage = StringTable.Security.PasswordMessages.PasswordChangeUrlMessage
            Else
                changeMethod = PasswordChangeMethodType.Manual
                DisplayMessage = StringTable.Security.PasswordMessages.ManualPasswordChangeMessage
            End If
        End If
        ' Set once at the end so that property-changed notifications for the method and all three
        ' visibility flags fire together.
        PasswordChangeMethod = changeMethod
    End Sub
    Public ReadOnly Property ChangePasswordCommand As ICommand
        Get
            ' A new RelayCommand is built on every read of this property.
            Return New RelayCommand(AddressOf OnChangePassword)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get

    End Property

    ''' <summary>
    ''' Runs on each page load. It refreshes the first-time flag that DoNavigate depends on and
    ''' empties the three password boxes.
    ''' </summary>
    Private Sub ChangePasswordVM_PageLoaded() Handles Me.PageLoaded
        m_IsFirstTime = AppUser.LoggedInUser.IsPasswordReset
        ClearPasswordInfo()
    End Sub

    Private Sub GetSecurityQuestions()
        Dim ApplicationUser As AppUser = AppUser.LoggedInUser
        SecurityQuestions = New List(Of SecurityQuestion)()
        ' The list depends on the user's AppUserTypeID, and a question is preselected only when
        ' the user already has a SecurityQuestionID; otherwise SelectedSecurityQuestion stays
        ' Nothing and RequiredFieldValidation reports it on save.
        SecurityQuestions = DataServicesFactory.GetSecurityDataservice().GetSecurityQuestions(ApplicationUser.AppUserTypeID)

        If (ApplicationUser.SecurityQuestionID.HasValue) Then
            Dim CurrentQuestion = DataServicesFactory.GetSecurityDataservice().GetSecurityQuestion(ApplicationUser.UserName)
            ' If the user's saved question is still offered, it is selected and the saved answer
            ' filled in. If not, the first question is picked with an empty answer, and the setter
            ' flags that empty answer as an error. If the list is empty, nothing is selected.
            If SecurityQuestions.Select(Function(_Question As SecurityQuestion) _Question.ID).Contains(CurrentQuestion.ID) Then
                SelectedSecurityQuestion = SecurityQuestions.Where(Function(_Question) _Question.ID = CurrentQuestion.ID).FirstOrDefault()
                SecurityQuestionAnswer = ApplicationUser.SecurityQuestionAnswer
            ElseIf SecurityQuestions.Count > 0 Then
                SelectedSecurityQuestion = SecurityQuestions.Item(0)
                SecurityQuestionAnswer = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the template with the limits from AppUser.SecurityConfiguration. For example, minimum
    ''' 8 and maximum 20 turn "[PasswordMinimumCharacters]" and "[PasswordMaximumCharacters]" into
    ''' "8" and "20".
    ''' </summary>
    Public Sub SetPasswordRulesMessage()
        Dim min_chars As Integer = AppUser.SecurityConfiguration.PasswordMinimumCharacters
        Dim max_chars As Integer = AppUser.SecurityConfiguration.PasswordMaximumCharacters
        Dim min_uppercase As Integer = AppUser.SecurityConfiguration.PasswordMinimumUppercase
        Dim min_number As Integer = AppUser.SecurityConfiguration.PasswordMinimumNumeric
        Dim min_special As Integer = AppUser.SecurityConfiguration.PasswordMinimumSpecial

        ' StringBuilder.Replace changes the builder in place and returns the same instance, so
        ' every assignment here edits m_PasswordRules itself.
        m_PasswordRules = m_PasswordRules.Replace("[PasswordMinimumCharacters]", min_chars.ToString())
        m_PasswordRules = m_PasswordRules.Replace("[PasswordMaximumCharacters]", max_chars.ToString())
        m_PasswordRules = m_PasswordRules.Replace("[PasswordMinimumUppercase]", min_uppercase.ToString())
        m_PasswordRules = m_PasswordRules.Replace("[PasswordMinimumNumeric]", min_number.ToString())
        m_PasswordRules = m_PasswordRules.Replace("[PasswordMinimumSpecial]", min_special.ToString()).Replace("special characters", "special characters (Accepted Special Characters are @#$%^&+= )")
        ' In Visual Basic "\n" is a literal backslash followed by n, so this turns those
        ' two-character markers in the template into real line breaks.
        m_PasswordRules = m_PasswordRules.Replace("\n", Environment.NewLine)
        ' These singular fixes run after the numbers are inserted: with PasswordMinimumSpecial =
        ' 1, "1 special characters (Accepted ...)" becomes "1 special character (Accepted ...)".
        m_PasswordRules = m_PasswordRules.Replace("1 special characters", "1 special character")
        m_PasswordRules = m_PasswordRules.Replace("1 numeric characters", "1 numeric character")
    End Sub

    ''' <summary>
    ''' Order of checks: required fields, new equals confirm, new differs from current, current
    ''' password matches the stored hash (skipped when ForgotPassword), then the save result. Each
    ''' failure adds an error under the "ChangePassword" key and stops there.
    ''' </summary>
    Private Sub OnChangePassword(ByVal NavigateTo As Object)
        Dim ApplicationUser As AppUser = AppUser.LoggedInUser
        ' Clears all earlier errors and re-adds one for each empty required field, so IsValid
        ' reflects only this attempt.
        RequiredFieldValidation()
        If IsValid() Then
            If NewPassword <> ConfirmPassword Then
                AddValidationError("ChangePassword", StringTable.Security.ChangePassword.NewAndConfirmDoesNotMatch, MessageType.Erratum)
            ElseIf CurrentPassword.Equals(NewPassword) Then
                AddValidationError("ChangePassword", StringTable.Security.ChangePassword.PasswordIsAlreadyUsedInUniquePeriod, MessageType.Erratum)
            Else
                'CreateEncrypted Password
                Dim hash As Byte() = New Byte(-1) {}
                Using md5Hasher As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
                    ' The hash input is the lower-cased user name followed directly by the trimmed
                    ' current password: user "JSmith" with password "abc" hashes the UTF-8 bytes
                    ' of "jsmithabc". The Base64 of that hash is then compared with
                    ' LoggedInUser.Password.
                    hash = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(Model.AppUser.LoggedInUser.UserName.ToLower + CurrentPassword))
                End Using
                Dim encryptedPassword = Convert.ToBase64String(hash)

                Dim returnCode As AppUser.ReturnCode
                ' With ForgotPassword set, the hash comparison is skipped and the save runs
                ' without the current password.
                If ForgotPassword OrElse AppUser.LoggedInUser.Password = encryptedPassword Then
                    ApplicationUser.SavePasswordChange(ApplicationUser.ID, NewPassword, SelectedSecurityQuestion.ID, SecurityQuestionAnswer, returnCode)

                    ' returnCode is checked after the save. Any code other than the three handled
                    ' here gives no message and no navigation.
                    If returnCode = AppUser.ReturnCode.PasswordIsRepeatedForUniquePeroid Then
                        ' Two line breaks separate the failure text from the filled-in rules text
                        ' so the user sees what the new password must meet.
                        AddValidationError("ChangePassword", StringTable.Security.ChangePassword.DoesNotSatisfyPasswordRule + Environment.NewLine + Environment.NewLine + PasswordRules, MessageType.Erratum)
                    ElseIf returnCode = AppUser.ReturnCode.PasswordHasBeenUsedBefore Then
                        AddValidationError("ChangePassword", StringTable.Security.ChangePassword.PasswordIsAlreadyUsedInUniquePeriod, MessageType.Erratum)
                    ElseIf (returnCode = AppUser.ReturnCode.Success) Then
                        PostStatusMessage(StringTable.Security.ChangePassword.PasswordChanged)
                        ' Reset before navigating so that leaving the page after a successful save
                        ' does not count as leaving unsaved changes.
                        PageIsDirty = False
                        DoNavigate()
                    End If
                Else
                    AddValidationError("ChangePassword", StringTable.Security.ChangePassword.InValidCurrentPassword, MessageType.Erratum)
                End If
            End If
            ' Errors added after RequiredFieldValidation still need the summary updated, so its
            ' visibility is checked again here.
            ValidationSummaryVisibilityCheck()
        End If
    End Sub

    Private Sub RequiredFieldValidation()
        ClearAllValidationErrors()
        ValidationSummaryVisibilityCheck()
        ' The raw fields are tested, not the trimmed getters, because they can still be Nothing;
        ' m_SecurityQuestionAnswer starts as Nothing when no answer was loaded.
        If Not ForgotPassword AndAlso (m_CurrentPassword Is Nothing OrElse String.IsNullOrEmpty(m_CurrentPassword.Trim())) Then
            AddValidationError("CurrentPassword", StringTable.Security.EmptyField.Replace("FieldName", "Current Password "), MessageType.Erratum)
        End If
        If (m_NewPassword Is Nothing OrElse String.IsNullOrEmpty(m_NewPassword.Trim())) Then
            AddValidationError("NewPassword", StringTable.Security.EmptyField.Replace("FieldName", "New Password"), MessageType.Erratum)
        End If

        If (m_ConfirmPassword Is Nothing OrElse String.IsNullOrEmpty(m_ConfirmPassword.Trim())) Then
            AddValidationError("ConfirmPassword", StringTable.Security.EmptyField.Replace("FieldName", "Confirm New Password"), MessageType.Erratum)
        End If
        If (m_SecurityQuestionAnswer Is Nothing OrElse String.IsNullOrWhiteSpace(m_SecurityQuestionAnswer.Trim())) Then
            AddValidationError("SecurityQuestionAnswer", StringTable.Security.EmptyField.Replace("FieldName", "Security Question Answer"), MessageType.Erratum)
            ' Raised so the view refreshes this field's error display, since this path adds the
            ' error without going through the setter.
            RaisePropertyChanged("SecurityQuestionAnswer")
        End If

        If (m_SelectedSecurityQuestion Is Nothing) Then
            AddValidationError("SelectedSecurityQuestion", StringTable.Security.EmptyField.Replace("FieldName", "Security Question"), MessageType.Erratum)
            RaisePropertyChanged("SelectedSecurityQuestion")
        End If
        ValidationSummaryVisibilityCheck()
    End Sub
    ''' <summary>
    ''' Shows the error summary exactly when at least one validation error is recorded.
    ''' </summary>
    Private Sub ValidationSummaryVisibilityCheck()
        If ValidationErrors.Count = 0 Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' In forgot-password mode the location context and displayed names are cleared and the user
    ''' returns to login. Otherwise the menu-bar path goes back for the Internal and Manual methods,
    ''' or to login for the URL method. Other paths go to login when forced, to the dashboard when
    ''' one location can be resolved, or to location selection when there is none.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        If Not ForgotPassword Then
            If Not m_CanPublishNavigateBack Then
                If (m_ForcePasswordChange) Then
                    EventService.GetEvent(Of Events.NavigateEvent).Publish(New NavigationPayload With {.Destination = "LoginView", .DataContext = New LoginVM()})
                ElseIf m_AssociatedLocationStatus = Model.AssociatedLocationStatus.ExactlyOne OrElse ((AppUser.LoggedInUser.DefaultClinic IsNot Nothing OrElse AppUser.LoggedInUser.DefaultLocalAgency IsNot Nothing OrElse AppUser.LoggedInUser.DefaultStateAgency IsNot Nothing) AndAlso m_AssociatedLocationStatus <> Model.AssociatedLocationStatus.MoreThanOne) Then
                    AppUser.GetWorkLocation()
                    ' GetWorkLocation sets LocationContext. Only the three listed levels set a
                    ' location name; any other context leaves SelectedLocationName unchanged.
                    Select Case AppUser.LocationContext
                        Case LocationContext.StateAgencyLevel
                            SelectedLocationName = AppUser.SelectedStateAgency.StateAgencyName
                        Case LocationContext.LocalAgencyLevel
                            SelectedLocationName = AppUser.SelectedLocalAgency.LocalAgencyName
                        Case LocationContext.ClinicLevel
                            SelectedLocationName = AppUser.SelectedClinicLocation.ClinicName
                    End Select
                    SelectClinicVM.UpdateAppUserPermissions()
                    Dim Dashboard = New Dashboard()
                    EventService.GetEvent(Of NavigateEvent).Publish(New NavigationPayload With {.Destination = "Dashboard", .DataContext = Dashboard})
                    ' Adding this line fixed the problem with the conditional setting of the dashboard tile background image
                    EventService.GetEvent(Of SetPageIdEvent).Publish(AppPermission.AppPermissionCodes.DashboardViewPermissionCode.ToString())

                ElseIf m_AssociatedLocationStatus = Model.AssociatedLocationStatus.None Then
                    NavigateToSelectClinicView()
                End If
            Else
                'this logic is added to check the password change method
                If (PasswordChangeMethod = PasswordChangeMethodType.Internal OrElse PasswordChangeMethod = PasswordChangeMethodType.Manual) Then
                    'This is when this page is Navigated from Menu Bar, so need to NavigateBack 
                    EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
                ElseIf (PasswordChangeMethod = PasswordChangeMethodType.Url) Then
                    EventService.GetEvent(Of Events.NavigateEvent).Publish(New NavigationPayload With {.Destination = "LoginView", .DataContext = New LoginVM()})
                End If
            End If

        Else
            AppUser.LocationContext = LocationContext.NoLocationContext
            SelectedLocationName = Nothing
            LoggedinUserName = Nothing
            EventService.GetEvent(Of NavigateEvent).Publish(New NavigationPayload With {.Destination = "LoginView", .DataContext = New LoginVM()})
        End If
    End Sub

    ''' <summary>
    ''' Menu-bar entries that are neither first-time nor forced just go back. Every other case sets
    ''' the greeting name, resolves the work location when it can, refreshes permissions and then
    ''' navigates back.
    ''' </summary>
    Private Sub DoNavigate()
        If Not IsFirstTime AndAlso Not m_ForcePasswordChange AndAlso m_CanPublishNavigateBack Then
            'This is when this page is Navigated from Menu Bar, so need to NavigateBack 
            EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        Else
            'First time login or page is navigated from login page
            LoggedinUserName = AppUser.LoggedInUser.Person.FirstName + " " + AppUser.LoggedInUser.Person.LastName
            ' Uses the same location test as OnCancel. When the status is MoreThanOne and no
            ' single location applies, no location is resolved and flow falls through to the
            ' permission update.
            If AssociatedLocationStatus = Model.AssociatedLocationStatus.ExactlyOne OrElse ((AppUser.LoggedInUser.DefaultClinic IsNot Nothing OrElse AppUser.LoggedInUser.DefaultLocalAgency IsNot Nothing OrElse AppUser.LoggedInUser.DefaultStateAgency IsNot Nothing) AndAlso AssociatedLocationStatus <> Model.AssociatedLocationStatus.MoreThanOne) Then
                AppUser.GetWorkLocation()
                Select Case AppUser.LocationContext
                    Case LocationContext.StateAgencyLevel
                        SelectedLocationName = AppUser.SelectedStateAgency.StateAgencyName
                    Case LocationContext.LocalAgencyLevel
                        SelectedLocationName = AppUser.SelectedLocalAgency.LocalAgencyName
                    Case LocationContext.ClinicLevel
                        SelectedLocationName = AppUser.SelectedClinicLocation.ClinicName
                End Select
            ElseIf AssociatedLocationStatus = Model.AssociatedLocationStatus.None Then
                NavigateToSelectClinicView()
                ' The early return skips UpdateAppUserPermissions and the navigate-back event,
                ' because the select-clinic view takes over.
                Return
            End If

            SelectClinicVM.UpdateAppUserPermissions()
            EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Setting the fields to empty makes each setter add an "empty field" error and mark the page
    ''' dirty, so all errors and the dirty flag are cleared afterwards, in that order.
    ''' </summary>
    Private Sub ClearPasswordInfo()
        CurrentPassword = String.Empty
        NewPassword = String.Empty
        ConfirmPassword = String.Empty
        ClearAllValidationErrors()
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Publishes navigation, then the page id for the select-location permission, then a logging-in
    ''' flag of True, in that order.
    ''' </summary>
    Private Sub NavigateToSelectClinicView()
        Dim SelectClinicVM = New SelectClinicVM()
        EventService.GetEvent(Of NavigateEvent).Publish(New NavigationPayload With {.Destination = "SelectClinicView", .DataContext = SelectClinicVM})
        'Adding this line fixed the problem with the conditional setting of the dashboard tile background image
        EventService.GetEvent(Of SetPageIdEvent).Publish(AppPermission.AppPermissionCodes.SelectLocationViewPermissionCode.ToString())
        'Navigating to Select Clinic Page, so set the isLoggngInValue to TRUE 
        EventService.GetEvent(Of UserLogingInEvent).Publish(True)
    End Sub
#End Region

End Class
