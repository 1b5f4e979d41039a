' Runs a login screen that works in two modes: sign-in with user ID and password, and sign-up with
' first name, last name and email. The constructor logs out any current user and then calls
' ParseApplicationProperties. If that method finds a GUID stored in the WPF application
' properties, it looks the user up and either navigates on or falls back to the sign-in form with
' an error. The Login and Verify commands first run RequiredFieldValidation on the fields of the
' visible mode. They then hand OnLoginThread or OnVerifyNewUser to StartAsynchronousTasks.
' Outcomes are shown as validation errors, under the "LoginValidation" key or a field name, and
' every navigation is done by publishing events on the shared event aggregator. IsPageLoading
' keeps a second login attempt from starting while one is still running.
Imports System.Configuration
Imports System.Linq
Imports System.Security.Principal
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.ServiceModel
Imports System.Data.Entity
Imports Microsoft.VisualBasic.ApplicationServices
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class LoginVM
    Inherits ViewModelBase

#Region " Class Member Declarations "
    ''' <summary>
    ''' The text fields start as "" rather than Nothing, so their getters return an empty string
    ''' before any value is set.
    ''' </summary>
    Private m_UserName As String = ""
    Private m_FirstName As String = ""
    Private m_LastName As String = ""
    Private m_EmailAddress As String = ""
    ''' <summary>
    ''' Filled only by ParseApplicationProperties from the "GUID" application property, and copied
    ''' onto the account built in OnVerifyNewUser. It stays "" when no GUID was handed over.
    ''' </summary>
    Private m_GUID As String = ""
    ''' <summary>
    ''' Starts as Nothing, which RequiredFieldValidation treats the same as empty. Only the
    ''' write-only Password property sets it.
    ''' </summary>
    Private m_Password As String
    ''' <summary>
    ''' Backing store for both LoginVisible and SignUpVisible. True means sign-in mode and False
    ''' means sign-up mode, and the value decides which fields RequiredFieldValidation checks.
    ''' </summary>
    Private m_LoginVisible As Boolean
    ''' <summary>
    ''' Set by OnLoginThread after a login whose location status was NoLocationsAssociated, and
    ''' never cleared in this class. While it is True, OnForgotPasswordActivated refuses the
    ''' security-question route.
    ''' </summary>
    Private m_NoLocationAssociated As Boolean
#End Region 

    ''' <summary>
    ''' The getter returns False whatever was set. The setter still passes the value to the base
    ''' class.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False ' overriding base property
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
        End Set
    End Property

#Region " Class Property Implementations "

    Public Property LoginVisible As Boolean
        Get
            Return m_LoginVisible
        End Get
        Set(ByVal value As Boolean)
            m_LoginVisible = value
            ' Both names are raised because SignUpVisible is computed from the same field, so
            ' controls bound to either mode refresh together.
            Me.RaisePropertyChanged("LoginVisible", "SignUpVisible")
        End Set
    End Property
    Public Property SignUpVisible As Boolean
        Get
            Return Not LoginVisible
        End Get
        Set(ByVal value As Boolean)
            ' Stores the inverse in the shared field, so setting SignUpVisible to True is the same
            ' as setting LoginVisible to False.
            m_LoginVisible = Not value
            Me.RaisePropertyChanged("SignUpVisible")
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal value As String)
            ' Input is trimmed before it is stored, so " user " becomes "user". The value must not
            ' be Nothing, because Trim is called on it.
            m_UserName = value.Trim
            ' An error is cleared only when the trimmed value is non-empty. Blank input keeps any
            ' existing error until RequiredFieldValidation runs again.
            If Not String.IsNullOrEmpty(m_UserName) Then
                ClearValidationErrors("UserName")
            End If
            ' Hides the error summary once the last error is gone. FirstName, LastName, Email and
            ' Password follow the same trim, clear and check pattern.
            ValidationSummaryVisibilityCheck()
        End Set
    End Property

    ''' <summary>
    ''' Has no getter, so the password can be set from the view but never read back through binding.
    ''' </summary>
    Public WriteOnly Property Password() As String
        Set(ByVal value As String)
            m_Password = value.Trim
            If Not String.IsNullOrEmpty(m_Password) Then
                ClearValidationErrors("Password")
            End If
            ValidationSummaryVisibilityCheck()
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal value As String)
            m_FirstName = value.Trim
            If Not String.IsNullOrEmpty(m_FirstName) Then
                ClearValidationErrors("FirstName")
            End If
            ValidationSummaryVisibilityCheck()
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return m_LastName
        End Get
        Set(ByVal value As String)
            m_LastName = value.Trim
            If Not String.IsNullOrEmpty(m_LastName) Then
                ClearValidationErrors("LastName")
            End If
            ValidationSummaryVisibilityCheck()
        End Set
    End Property

    Public Property Email() As String
        Get
            Return m_EmailAddress
        End Get
        Set(ByVal value As String)
            m_EmailAddress = value.Trim
            If Not String.IsNullOrEmpty(m_EmailAddress) Then
                ClearValidationErrors("Email")
            End If
            ValidationSummaryVisibilityCheck()
        End Set
    End Property

    Private m_VerifySecurityQuestionViewModel As VerifySecurityQuestionVM
    Public Property VerifySecurityQuestionViewModel() As VerifySecurityQuestionVM
        Get
            Return m_VerifySecurityQuestionViewModel
        End Get
        Set(value As VerifySecurityQuestionVM)
            m_VerifySecurityQuestionViewModel = value

            RaisePropertyChanged("VerifySecurityQuestionViewModel")
        End Set
    End Property

    ''' <summary>
    ''' Forwards to VerifySecurityQuestionViewModel, so that view model must be assigned before this
    ''' property is read or written. OnForgotPasswordActivated always creates one before setting
    ''' this to True.
    ''' </summary>
    Public Property ForgotPasswordActive() As Boolean
        Get
            Return m_VerifySecurityQuestionViewModel.IsActive
        End Get
        Set(ByVal value As Boolean)
            m_VerifySecurityQuestionViewModel.IsActive = value
            RaisePropertyChanged("ForgotPasswordActive")
        End Set
    End Property

    Private m_PopupTitle As String
    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

#End Region

#Region " Class Constructors "
    Sub New()
        ' The shared cache is cleared first, so nothing cached for the previous session reaches
        ' the new one.
        NavigationManager.ClearSharedCache()

        ' A user still marked as logged in is logged out here, their displayed name is cleared,
        ' the auto-logoff timer is stopped and data service connections are reset, before anything
        ' else is looked up.
        If AppUser.LoggedInUser IsNot Nothing Then
            ' logout previous user
            AppUser.LoggedInUser.LogOut()
            LoggedinUserName = Nothing

            StopAutoLogoff()
            DataServicesFactory.ResetDataServiceConnections()
            ' The timeout notice is shown at most once per timeout, because the flag is reset
            ' right after the message is published.
            If NavigationManager.SystemTimeOutOccured Then
                ' The message text is filled with the configured timeout period in minutes.
                Dim statusMessage = String.Format(StringTable.NavigationManager.MessageBoxPrompt.ApplicationTimeoutStatusMessage, AppUser.SecurityConfiguration.TimeoutPeriodInMinutes)
                Dim StatusEventArgObject As New StatusMessageEventArgs(statusMessage, StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(StatusEventArgObject)
                NavigationManager.SystemTimeOutOccured = False

            End If
        End If

        ' A GUID handed over through the application properties is handled before the page ID and
        ' title are set.
        ParseApplicationProperties()

        Const pageID As Integer = 80001
        Me.ImageResource = "/Tormevo.Clinic.View;component/resources/images/applicant.png"
        EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent).Publish(pageID.ToString())
        Me.PageTitle = "Log In"

        Dim LoginName As String = ConfigurationManager.AppSettings.Item("PrepopulateLoginName")
        If Not String.IsNullOrEmpty(LoginName) Then
            If LoginName.ToLower = "y" OrElse LoginName.ToLower = "true" Then
                Dim svcLoginName As String = WindowsIdentity.GetCurrent.Name
                If svcLoginName.IndexOf("\") > -1 Then
                    ' Assignment goes through the UserName setter, so the value is trimmed and any
                    ' UserName error is cleared.
                    Me.UserName = svcLoginName.Split("\"c)(1)
                Else
                    Me.UserName = svcLoginName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The four keys are set to "" rather than removed. A later ParseApplicationProperties then
    ''' reads a zero-length GUID and shows the sign-in form.
    ''' </summary>
    Public Sub ClearApplicationProperties()
        System.Windows.Application.Current.Properties("GUID") = String.Empty
        System.Windows.Application.Current.Properties("FirstName") = String.Empty
        System.Windows.Application.Current.Properties("LastName") = String.Empty
        System.Windows.Application.Current.Properties("Email") = String.Empty
    End Sub

    ''' <summary>
    ''' Each of the four keys is read separately. A missing key gives Nothing, which becomes "". A
    ''' stored value that is not a String makes the CType conversion throw.
    ''' </summary>
    Public Sub ParseApplicationProperties()

        Dim guid As String
        Dim oguid As Object = System.Windows.Application.Current.Properties("GUID")

        If oguid IsNot Nothing Then
            guid = CType(oguid, String)
        Else
            guid = String.Empty
        End If

        Dim firstName As String
        Dim ofirstName As Object = System.Windows.Application.Current.Properties("FirstName")

        If ofirstName IsNot Nothing Then
            firstName = CType(ofirstName, String)
        Else
            firstName = String.Empty
        End If

        Dim lastName As String
        Dim olastName As Object = System.Windows.Application.Current.Properties("LastName")

        If olastName IsNot Nothing Then
            lastName = CType(olastName, String)
        Else
            lastName = String.Empty
        End If

        Dim email As String
        Dim oemail As Object = System.Windows.Application.Current.Properties("Email")

        If oemail IsNot Nothing Then
            email = CType(oemail, String)
        Else
            email = String.Empty
        End If


        ' A non-empty GUID means an identity was handed over, so the user is looked up by GUID
        ' instead of by user ID and password.
        If guid.Length > 0 Then

            ' The names and email go through the property setters, so they are trimmed and any
            ' matching errors are cleared.
            Me.Email = email
            Me.FirstName = firstName
            Me.LastName = lastName

            m_GUID = guid
            ' Sign-up mode is the default while the GUID is handled. The error cases below switch
            ' back to sign-in mode.
            LoginVisible = False

            Dim loggedInTormevoAppUser As AppUser = Nothing
            Dim navEvent As NavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)()

            Dim result As AppUser.ReturnCode
            ' LookupUser returns the outcome through the ByRef result argument. The returned user
            ' may be Nothing when the GUID is unknown.
            loggedInTormevoAppUser = AppUser.LookupUser(guid, Me.Email, firstName, lastName, result)

            Select Case result

                Case AppUser.ReturnCode.Success
                    ' Reads AppUser.LoggedInUser rather than the returned object, so on success
                    ' LookupUser is relied on to have set the logged-in user.
                    LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                    PostStatusMessage("You have logged in successfully.")
                    ' check if there is any clinic left checked out.
                    AlertCheckoutClinicsCheckIn()

                    'Record Login History
                    DataServicesFactory.GetSecurityDataservice.RecordSucessfulLogin(loggedInTormevoAppUser.ID, loggedInTormevoAppUser.UserName)

                    'Navigate Page
                    Dim clinicSelectionVM As SelectClinicVM = New SelectClinicVM()
                    ' Goes straight to the clinic selection view with a new SelectClinicVM as its
                    ' data context.
                    navEvent.Publish(New NavigationPayload With {.Destination = "SelectClinicView",
                                                                 .DataContext = clinicSelectionVM})

                    Const pageID As Integer = 80003
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)().Publish(pageID.ToString())

                    EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)

                ' Nothing happens here. The form stays in sign-up mode with the names and email
                ' filled in, and m_GUID is kept for OnVerifyNewUser.
                Case AppUser.ReturnCode.GUIDNotFound

                Case AppUser.ReturnCode.NewlyCreatedAccount

                    ' The account's user ID is filled in so the user only has to read the error
                    ' shown in sign-in mode.
                    Me.UserName = loggedInTormevoAppUser.UserName

                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountSetToStartInFuture,
                                       MessageType.Erratum)

                    LoginVisible = True

                Case AppUser.ReturnCode.AccountDeactivated

                    Me.UserName = loggedInTormevoAppUser.UserName

                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountDeActivated,
                                       MessageType.Erratum)

                    LoginVisible = True

            End Select

            ' The handed-over values are cleared after every lookup outcome, so a later LoginVM
            ' does not repeat the lookup. m_GUID keeps its copy.
            ClearApplicationProperties()

        Else
            ' No GUID was handed over, so the plain sign-in form is shown.
            LoginVisible = True
        End If

    End Sub

    ''' <summary>
    ''' Starts from an empty error set, so an error that was fixed does not linger. It then checks
    ''' only the fields of the visible mode. The "FieldName" placeholder in the shared empty-field
    ''' message is replaced with the field's label, for example "User ID". PropertyChanged is raised
    ''' for each failing field so the bound control re-reads its validation state.
    ''' </summary>
    Private Sub RequiredFieldValidation()
        ClearAllValidationErrors()

        If LoginVisible Then
            ' Login Is Visible - Validating Username And Password
            If m_UserName Is Nothing OrElse String.IsNullOrEmpty(m_UserName.Trim) Then
                AddValidationError("UserName", StringTable.Security.EmptyField.Replace("FieldName", "User ID"), MessageType.Erratum)
                RaisePropertyChanged("UserName")
            End If
            If m_Password Is Nothing OrElse String.IsNullOrEmpty(m_Password.Trim) Then
                AddValidationError("Password", StringTable.Security.EmptyField.Replace("FieldName", "Password"), MessageType.Erratum)
                RaisePropertyChanged("Password")
            End If
        Else
            ' SignUp Is Visible - Validating FirstName, LastName And Email Address
            If m_FirstName Is Nothing OrElse String.IsNullOrEmpty(m_FirstName.Trim) Then
                AddValidationError("FirstName", StringTable.Security.EmptyField.Replace("FieldName", "First Name"), MessageType.Erratum)
                RaisePropertyChanged("FirstName")
            End If
            If m_LastName Is Nothing OrElse String.IsNullOrEmpty(m_LastName.Trim) Then
                AddValidationError("LastName", StringTable.Security.EmptyField.Replace("FieldName", "Last Name"), MessageType.Erratum)
                RaisePropertyChanged("LastName")
            End If
            If m_EmailAddress Is Nothing OrElse String.IsNullOrEmpty(m_EmailAddress.Trim) Then
                AddValidationError("Email", StringTable.Security.EmptyField.Replace("FieldName", "Email Address"), MessageType.Erratum)
                RaisePropertyChanged("Email")
            End If
        End If

        ValidationSummaryVisibilityCheck()
    End Sub

    ''' <summary>
    ''' The summary is shown exactly when at least one validation error is recorded.
    ''' </summary>
    Private Sub ValidationSummaryVisibilityCheck()
        If ValidationErrors.Count() = 0 Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

#End Region

#Region " Class Exposed Commands "

    ''' <summary>
    ''' Each read builds a new RelayCommand bound to OnLogin.
    ''' </summary>
    Public ReadOnly Property LoginCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnLogin)
        End Get
    End Property

    Public ReadOnly Property VerifyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnVerify)
        End Get
    End Property

    ''' <summary>
    ''' The required-field check runs on the calling thread. The login work is started only when no
    ''' errors remain.
    ''' </summary>
    Private Sub OnLogin(ByVal NavigateTo As Object)
        RequiredFieldValidation()
        If IsValid Then
            StartAsynchronousTasks(AddressOf OnLoginThread)
        End If

    End Sub

    ''' <summary>
    ''' Same gate as OnLogin, but for the sign-up path that creates a new account.
    ''' </summary>
    Private Sub OnVerify(ByVal NavigateTo As Object)
        RequiredFieldValidation()
        If IsValid Then
            StartAsynchronousTasks(AddressOf OnVerifyNewUser)
        End If
    End Sub

    ''' <summary>
    ''' One-shot handler that OnLoginThread subscribes just before announcing a successful login.
    ''' After it publishes navigation to the Dashboard view, it removes its own subscription so a
    ''' later LoginSuccessfullHandledProceed event does not navigate again.
    ''' </summary>
    Private Sub GotoDashBoard(ByVal param As Boolean)
        Dim DashBoardViewmodel As New Dashboard
        Dim navEvent As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payLoad As New NavMgrNavigationPayload() With {.View = "Dashboard", .ViewModel = DashBoardViewmodel}
        navEvent.Publish(payLoad)
        EventAggregatorservice.EventService.GetEvent(Of LoginSuccessfullHandledProceed)().Unsubscribe(New Action(Of Boolean)(AddressOf GotoDashBoard))
    End Sub

    Private Sub OnLoginThread()

        ' Earlier errors are cleared before the attempt, so only this attempt's outcome is shown.
        ClearAllValidationErrors()

        ' Re-entry guard. A second call while one is running returns at once. Every path that
        ' finishes must set IsPageLoading back to False, as the early return for rejected user
        ' types does.
        If IsPageLoading Then
            Exit Sub
        Else
            IsPageLoading = True
        End If

        Dim loggedInTormevoAppUser As AppUser = Nothing
        Dim loginResult As AppUser.ReturnCode
        Dim newUserResult As AssociatedLocationStatus
        Dim daysTillExpiration As Integer
        Dim passwordExpirationDate As DateTime
        ' The current time is captured once and used for the wait-period calculation in the
        ' LastAccessWaitPeriod case.
        Dim dateTimeNow As DateTime = TormevoDateTime.Now
        Dim navEvent As NavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)()

        ' Not only as a custom message but also used to determine login failure for internal 
        Dim str As String = StringTable.Security.LoginValidationStatusMessage.AccessDeniedForExternalUsers
        ' Filled by AuthenticateUser. For the needsInternalLogin paths it holds the message to
        ' show, and for PasswordExpiryNotice it holds a day count as text.
        Dim sriError As String = String.Empty
        Dim needsInternalLogin As Boolean = False

        ' Lookup user in database. If not there, then it is new user
        Dim needsInternalAuthentication As Boolean = False

        Dim appUserTypeID As Integer
        ' The user type comes back through the ByRef argument. A False result means the user ID
        ' was not found, which below becomes UserDoesNotExists without an authentication attempt.
        needsInternalAuthentication = AppUser.GetAppUserTypeByUserName(m_UserName, appUserTypeID)

        ' SRI might still apply. Attempt authentication on their system. If it fails, notify and abort. Otherwise, AppUser.AuthenticateUser will handle internal
        If needsInternalAuthentication Then
            ' All these folks have to go through SRI
            If appUserTypeID <> AppUser.AppUserType.Analyst AndAlso appUserTypeID <> AppUser.AppUserType.Vendor Then
                ' Only Analyst and Vendor users go on to authenticate. Any other found type is
                ' refused with a message picked by type, and types other than ExternalVendor and
                ' Participant get the default message held in str.
                If appUserTypeID = AppUser.AppUserType.ExternalVendor Then
                    str = StringTable.Security.LoginValidationStatusMessage.AccessDeniedForExternalVendor
                ElseIf appUserTypeID = AppUser.AppUserType.Participant Then
                    str = StringTable.Security.LoginValidationStatusMessage.AccessDeniedForExternalParticipant
                End If
                AddValidationError("LoginValidation", str, MessageType.Erratum)
                ValidationSummaryVisibilityCheck()
                IsPageLoading = False
                Return
            End If
        End If

        Dim loginLogSaver As New LogSaver()
        If needsInternalAuthentication Then
            ' AuthenticateUser fills loginResult, newUserResult, needsInternalLogin and sriError
            ' by reference. Those four values decide every branch of the Select below.
            loggedInTormevoAppUser = AppUser.AuthenticateUser(m_UserName, m_Password, loginResult, newUserResult, needsInternalLogin, sriError)

        Else
            loginResult = AppUser.ReturnCode.UserDoesNotExists
            ' An unknown user ID is still logged as a failed login, with no user ID number.
            AddLoginHistory(Nothing, UserName, False)
        End If

        Select Case loginResult

            Case AppUser.ReturnCode.Success

                Dim versioningShell As New VersioningShell()
                Dim versions As Tuple(Of String, String) = versioningShell.SoftwareDBVersions()
                ' Item1 is shown as the database version and Item2 as the code version. A mismatch
                ' only posts a warning and does not stop the login. An empty database version is
                ' shown as "?".
                If Not String.Equals(versions.Item1, versions.Item2) Then
                    'A 'Normal or 'Code' version mismatch.
                    PostStatusMessage("Software and Database appear to be out of sync.  DB: " & IIf(String.IsNullOrWhiteSpace(versions.Item1), "?", versions.Item1).ToString() & "  Code: " & versions.Item2)
                End If


                ' In this method, the auto-logoff timer is started only for a plain successful
                ' login.
                InitiateAutoLogoff()

                ' clear out defaultClinicID if it is not offline clinic
                If StartUpVM.OfflineServerInCheckedOutMode() Then
                    ' In offline checked-out mode, a default clinic that is not an offline clinic
                    ' is dropped, so the user is not routed to a clinic that cannot be used
                    ' offline.
                    If loggedInTormevoAppUser.DefaultClinicID IsNot Nothing Then
                        If Not SelectClinicVM.IsOfflineClinic(CInt(loggedInTormevoAppUser.DefaultClinicID)) Then
                            loggedInTormevoAppUser.DefaultClinicID = Nothing
                        End If
                    End If
                End If


                ' The dashboard path is taken when the user has exactly one location or any
                ' default clinic, local agency or state agency, as long as the status is not
                ' NoLocationsAssociated. For example, MultipleLocations with a DefaultClinicID
                ' still comes here rather than to clinic selection. Or evaluates every operand, so
                ' LoggedInUser must not be Nothing.
                If (newUserResult = AssociatedLocationStatus.SingleLocation Or
                    AppUser.LoggedInUser.DefaultClinicID.HasValue Or
                    AppUser.LoggedInUser.DefaultLocalAgencyID.HasValue Or
                    AppUser.LoggedInUser.DefaultStateAgencyID.HasValue) AndAlso
                    newUserResult <> AssociatedLocationStatus.NoLocationsAssociated Then
                    ' user with not more than one location gets directed to the SelectWorkLocationVM
                    AppUser.GetWorkLocation()
                    If AppUser.LoggedInUser.Person IsNot Nothing Then
                        LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                    End If

                    ' The header location name follows the context chosen by GetWorkLocation. Any
                    ' other context leaves SelectedLocationName unchanged.
                    Select Case AppUser.LocationContext
                        Case LocationContext.StateContext
                            SelectedLocationName = AppUser.SelectedStateAgency.StateAgencyName
                        Case LocationContext.LocalAgencyContext
                            SelectedLocationName = AppUser.SelectedLocalAgency.LocalAgencyName
                        Case LocationContext.ClinicContext
                            SelectedLocationName = AppUser.SelectedClinicLocation.ClinicName
                    End Select

                    PostStatusMessage("You have logged in successfully.")
                    AlertCheckoutClinicsCheckIn()

                    ' update logged-in user permissions
                    SelectClinicVM.UpdateAppUserPermissions()

                    ' The subscription is made before LoginSuccessfull is published, so a handler
                    ' that answers with LoginSuccessfullHandledProceed reaches GotoDashBoard.
                    ' ThreadOption.UIThread runs the navigation on the UI thread.
                    EventAggregatorservice.EventService.GetEvent(Of LoginSuccessfullHandledProceed)().Subscribe(New Action(Of Boolean)(AddressOf GotoDashBoard), ThreadOption.UIThread)
                    EventAggregatorservice.EventService.GetEvent(Of LoginSuccessfull)().Publish(True)
                    Const pageID As Integer = 80000
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)().Publish(pageID.ToString())

                    EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)

                ElseIf newUserResult = AssociatedLocationStatus.MultipleLocations Then
                    ' User is associated to
                    LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                    PostStatusMessage("You have logged in successfully.")
                    ' check if there is any clinic left checked out.
                    AlertCheckoutClinicsCheckIn()

                    Dim clinicSelectionVM As SelectClinicVM = New SelectClinicVM()
                    navEvent.Publish(New NavigationPayload With {.Destination = "SelectClinicView",
                                                                 .DataContext = clinicSelectionVM})

                    Const pageID As Integer = 80003
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)().Publish(pageID.ToString())

                    EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)

                ElseIf newUserResult = AssociatedLocationStatus.NoLocationsAssociated Then

                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.NoClinicsAssociated,
                                       MessageType.Erratum)
                End If

            Case AppUser.ReturnCode.InvalidPassword

                If Not needsInternalLogin Then
                    Dim message As String = StringTable.Security.LoginValidationStatusMessage.InvalidPassword
                    ' The message names the remaining tries, maximum minus failed. With a
                    ' maximum of 5 and 4 failures it shows 1, so the plural "attempts" becomes
                    ' "attempt". loggedInTormevoAppUser must not be Nothing on this path.
                    If AppUser.SecurityConfiguration.MaximumFailedAttempts - loggedInTormevoAppUser.FailedAttempts = 1 Then
                        message = message.Replace("attempts", "attempt")
                    End If
                    ' "FailedAttempts" in the message becomes the remaining count, and each "/n"
                    ' becomes a real line break. When needsInternalLogin is True, the text from
                    ' sriError is shown instead.
                    AddValidationError("LoginValidation", message.Replace("FailedAttempts",
                        (AppUser.SecurityConfiguration.MaximumFailedAttempts - loggedInTormevoAppUser.FailedAttempts).
                        ToString).Replace("/n", Environment.NewLine), MessageType.Erratum)
                Else
                    AddValidationError("LoginValidation", sriError, MessageType.Erratum)
                End If

            Case AppUser.ReturnCode.AccountIsLockedOut

                If Not needsInternalLogin Then
                    ' The "ReattemptWaitPeriodInMinutes" placeholder is filled with the configured
                    ' full wait period.
                    AddValidationError("LoginValidation", StringTable.Security.
                                                          LoginValidationStatusMessage.AccountLockedOut.Replace("ReattemptWaitPeriodInMinutes", AppUser.SecurityConfiguration.ReattemptWaitPeriodInMinutes.ToString),
                                       MessageType.Erratum)

                Else
                    AddValidationError("LoginValidation", sriError, MessageType.Erratum)
                End If

            Case AppUser.ReturnCode.LastAccessWaitPeriod

                ' The whole minutes elapsed since the last login are taken from the wait.
                ' With a 30 minute wait and a last login 12 minutes ago the notice shows 18.
                ' LastLoginDate must have a value here, or .Value throws.
                Dim lockOutTime As Integer = AppUser.SecurityConfiguration.ReattemptWaitPeriodInMinutes - CInt(Math.Floor(dateTimeNow.Subtract(loggedInTormevoAppUser.LastLoginDate.Value).TotalMinutes))
                AddValidationError("LoginValidation", StringTable.Security.
                                                      LoginValidationStatusMessage.AccountLockOutWaitTimeNotice.Replace("ReattemptWaitPeriodInMinutes", lockOutTime.ToString),
                                   MessageType.Erratum)
            ' First-time and grace-period logins both force a password change before the user can
            ' continue, unless no location is linked to the account.
            Case AppUser.ReturnCode.FirstTimeLogin, AppUser.ReturnCode.GracePeriodLogin
                If newUserResult = AssociatedLocationStatus.NoLocationsAssociated Then
                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.NoClinicsAssociated,
                                       MessageType.Erratum)
                Else

                    PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.FirstTimeLogin)
                    ' check if there is any clinic left checked out.
                    AlertCheckoutClinicsCheckIn()

                    LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                    ' The True argument and the location status go to the change-password view
                    ' model so it can continue the login afterwards.
                    Dim changePasswordViewModel As ChangePasswordVM = New ChangePasswordVM(True, newUserResult)
                    navEvent.Publish(New NavigationPayload With {.Destination = "ChangePasswordView",
                                                                 .DataContext = changePasswordViewModel})

                    Const pageID As Integer = 80002
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)().Publish(pageID.ToString())

                    EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)
                End If

            Case AppUser.ReturnCode.AccountDeactivated

                If Not needsInternalLogin Then
                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountDeActivated,
                                       MessageType.Erratum)
                Else
                    AddValidationError("LoginValidation", sriError, MessageType.Erratum)
                End If

            ' A password change is offered but the login goes ahead to the change-password view,
            ' unless no location is linked to the account.
            Case AppUser.ReturnCode.ChangePasswordNotice
                ' Password Expiry with less than 90 days
                If newUserResult = AssociatedLocationStatus.NoLocationsAssociated Then
                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.NoClinicsAssociated,
                                       MessageType.Erratum)
                Else

                    Dim changePasswordViewModel As ChangePasswordVM

                    ' When needsInternalLogin is True, the notice text comes from sriError and the
                    ' change-password view model is built with no arguments.
                    If needsInternalLogin Then
                        PostStatusMessage(sriError)
                        changePasswordViewModel = New ChangePasswordVM()
                    Else
                        passwordExpirationDate = loggedInTormevoAppUser.PasswordExpiryDate.Value
                        ' Whole days from today to the expiry date. A date of yesterday gives -1
                        ' and shows the already-expired message. Zero or more gives the other
                        ' message.
                        daysTillExpiration = passwordExpirationDate.Subtract(TormevoDate.Today.Date).Days
                        If daysTillExpiration < 0 Then
                            PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.PasswordAlreadyExpired)
                        Else
                            PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.PasswordExpiringToday)
                        End If
                        changePasswordViewModel = New ChangePasswordVM(True, newUserResult)
                    End If

                    ' check if there is any clinic left checked out.

                    AlertCheckoutClinicsCheckIn()

                    LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                    navEvent.Publish(New NavigationPayload With {.Destination = "ChangePasswordView",
                                                                 .DataContext = changePasswordViewModel})

                    Const pageID As Integer = 80002
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)().Publish(pageID.ToString())

                    EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)
                End If
            ' The login goes ahead to a notice page that shows how many days are left.
            Case AppUser.ReturnCode.PasswordExpiryNotice
                'Password Expiry with 90 days
                If newUserResult = AssociatedLocationStatus.NoLocationsAssociated Then
                    AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.NoClinicsAssociated,
                                       MessageType.Erratum)
                Else

                    If needsInternalLogin Then
                        ' Here sriError must hold a whole number of days, or Integer.Parse throws.
                        ' For example "10" gives 10.
                        daysTillExpiration = Integer.Parse(sriError)
                    Else
                        passwordExpirationDate = loggedInTormevoAppUser.PasswordExpiryDate.Value
                        ' Computed as in the ChangePasswordNotice case. An expiry date ten days
                        ' ahead gives 10, which is passed to PasswordExpiryNotificationVM.
                        daysTillExpiration = passwordExpirationDate.Subtract(TormevoDate.Today.Date).Days
                    End If
                    ' check if there is any clinic left checked out.

                    AlertCheckoutClinicsCheckIn()

                    LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                    Dim expiryNoticeVM As PasswordExpiryNotificationVM = New PasswordExpiryNotificationVM(daysTillExpiration, newUserResult)
                    navEvent.Publish(New NavigationPayload With {.Destination = "PasswordExpiryNotice",
                                                                 .DataContext = expiryNoticeVM})

                    Const pageID As Integer = 80004
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)().Publish(pageID.ToString())

                    EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)
                End If
            ' Also reached when GetAppUserTypeByUserName found no user and authentication was
            ' skipped.
            Case AppUser.ReturnCode.UserDoesNotExists

                AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.UserDoesNotExists,
                                       MessageType.Erratum)

            Case AppUser.ReturnCode.NewlyCreatedAccount

                AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountSetToStartInFuture,
                                       MessageType.Erratum)

            ' Any other outcome shows sriError, which is still "" unless AuthenticateUser set it.
            Case Else
                AddValidationError("LoginValidation", sriError,
                       MessageType.Erratum)

        End Select

        ' The summary is updated once after whichever branch ran.
        ValidationSummaryVisibilityCheck()

        IsPageLoading = False

        ' Only ever sets the flag, so a later successful attempt by the same instance does not
        ' clear it.
        If newUserResult = AssociatedLocationStatus.NoLocationsAssociated Then
            m_NoLocationAssociated = True
        End If
    End Sub

    Private Sub OnVerifyNewUser()
        ClearAllValidationErrors()

        ' The base user ID is the first letter of the first name plus the last name, both in lower
        ' case. "Ann" and "Lee" give "alee". FirstName must be non-empty or Substring throws,
        ' which the sign-up validation in OnVerify ensures.
        Dim userID As String = FirstName.Substring(0, 1).ToLower & LastName.ToLower

        Dim newUserID As String = userID
        Dim loopIndex As Integer = 1
        Dim validLogin As Boolean = False

        ' The login service is asked about one candidate per pass. A taken "alee" is followed by
        ' "alee1", then "alee2". The counter is added to the base ID each time, not to the
        ' previous candidate.
        Do
            Dim existingUser = DataServicesFactory.GetLoginDataservice().GetUserByUserName(newUserID)
            If existingUser IsNot Nothing Then
                newUserID = userID & loopIndex.ToString
                loopIndex += 1

            Else
                validLogin = True
            End If
        Loop Until validLogin

        ' The account is created as an inactive Analyst account carrying m_GUID, with an
        ' inactivation reason and today's start date. IsActive False means the user cannot proceed
        ' until the account is activated.
        Dim newAppUser As New AppUser() With {.AppUserTypeID = AppUser.AppUserType.Analyst,
            .UserName = newUserID,
            .IsAccountLocked = False,
            .GUID = m_GUID,
            .PasswordExpiryDate = Nothing,
            .Password = "usesOIDC",
            .FailedAttempts = 0,
            .IsPasswordReset = True,
            .IsActive = False,
            .InactivatedByAppUserID = AppUser.AppUserType.Analyst,
            .InactiveDate = TormevoDate.Today,
            .InactivationReason = "Initial Setup is incomplete",
            .IsArchived = False,
            .ResetPasswordExpiryDate = Nothing,
            .EndDate = Nothing,
            .StartDate = TormevoDate.Today,
            .ForceInternalAuthentication = False,
            .InternalAuthentication = True}


        ' The Person record holds the trimmed names and email, with the other text fields set to
        ' "".
        Dim newPerson As New Model.Person() With {.FirstName = FirstName,
                                         .LastName = LastName,
                                         .MiddleName = String.Empty,
                                         .Suffix = String.Empty,
                                         .EmailAddress = Email,
                                         .Division = String.Empty,
                                         .Department = String.Empty,
                                         .Manager = String.Empty}


        ' The account and person are passed to the login service together in one call.
        Tormevo.Model.DataServicesFactory.GetLoginDataservice.SaveNewUser(newAppUser, newPerson)

        ' A one-button popup confirms the request and repeats the name and email the user entered.
        Me.MessageBoxVM = New MessageBoxVM()
        Me.MessageBoxVM.UseButtonOk = True
        Me.MessageBoxVM.MessageText =
            $"Lakeland administrators need to grant your user account access permissions before you can begin using the system. {vbNewLine}An email has been sent to them initiating this request. To reference this in the future remind them of your account using this information. {vbNewLine}Name: {FirstName + " " + LastName}{vbNewLine}Email: {Email}"
        Me.MessageBoxVM.ShowPopup = True
    End Sub

#End Region


#Region " Login Exposed Commands "

    Public ReadOnly Property ForgotPasswordCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnForgotPasswordActivated)
        End Get
    End Property

    ''' <summary>
    ''' Picks one of three reset routes for the entered user ID. The security question is used when
    ''' both the user and the system allow internal authentication. Otherwise a configured retrieval
    ''' URL is used if one is set, and a manual message is shown if not. Errors are shown in the
    ''' summary popup.
    ''' </summary>
    Protected Overridable Sub OnForgotPasswordActivated(ByVal Value As Object)
        ClearAllValidationErrors()

        ' UserName is never Nothing, since its field starts as "" and the setter stores trimmed
        ' text, so Length is safe to read.
        If UserName.Length = 0 Then
            AddValidationError("UserName", StringTable.Security.EmptyField.Replace("FieldName", "User ID"), MessageType.Erratum)
            ShowValidationErrorSummaryPopup = True
        Else
            Dim candidateSet = DataServicesFactory.GetSecurityDataservice.GetUserByUserName(UserName)
            If candidateSet Is Nothing Then
                AddValidationError("UserName", StringTable.Security.LoginValidationStatusMessage.UserDoesNotExists,
                                   MessageType.Erratum)
                ShowValidationErrorSummaryPopup = True
            Else
                ' The security-question route needs both the user's InternalAuthentication flag
                ' and the system-wide AllowInternalAuthentication setting. If either is False, the
                ' URL or manual route is used.
                If (candidateSet.InternalAuthentication AndAlso SystemConfiguration.Current.AllowInternalAuthentication) Then
                    ' in case user has internal authentication rights AND internal authentication is turned on
                    If Not candidateSet.SecurityQuestionID.HasValue Then
                        ' Make sure internal user has security question, otherwise no reset password can happen
                        AddValidationError("UserName", "Security question has not been set up for this user",
                                            MessageType.Erratum)
                        ShowValidationErrorSummaryPopup = True
                    Else
                        ' Uses the flag left by an earlier login attempt in this view model, so a
                        ' user with no linked location is not offered a security-question reset.
                        If (m_NoLocationAssociated = True) Then
                            AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.NoClinicsAssociated,
                                          MessageType.Erratum)
                            ShowValidationErrorSummaryPopup = True
                        Else
                            ' if everything checks out then activate
                            VerifySecurityQuestionViewModel = New VerifySecurityQuestionVM()
                            VerifySecurityQuestionViewModel.UserName = m_UserName
                            VerifySecurityQuestionViewModel.PasswordRetrievalType = VerifySecurityQuestionVM.PasswordRetrievalTypes.Internal
                            PopupTitle = StringTable.Security.PasswordMessages.VerifySequrityQuestion
                            ShowValidationErrorSummaryPopup = False
                            ' Set last, because ForgotPasswordActive writes through to the
                            ' VerifySecurityQuestionViewModel configured just above.
                            ForgotPasswordActive = True
                        End If

                    End If
                Else
                    ' An empty or missing PasswordRetrievalUrl setting falls through to the manual
                    ' route.
                    Dim url As String = ConfigurationManager.AppSettings.Item("PasswordRetrievalUrl")
                    If Not String.IsNullOrEmpty(url) Then
                        ' For Url based password retrieval.
                        VerifySecurityQuestionViewModel = New VerifySecurityQuestionVM()
                        VerifySecurityQuestionViewModel.PasswordRetrievalUrl = url
                        VerifySecurityQuestionViewModel.DisplayMessage = StringTable.Security.PasswordMessages.PasswordRetrievalUrlMessage
                        VerifySecurityQuestionViewModel.PasswordRetrievalType = VerifySecurityQuestionVM.PasswordRetrievalTypes.Url
                        PopupTitle = StringTable.Security.PasswordMessages.PasswordRetrievalTitle
                        ShowValidationErrorSummaryPopup = False
                        ForgotPasswordActive = True

                    Else
                        ' For Manual password retrieval.
                        VerifySecurityQuestionViewModel = New VerifySecurityQuestionVM()
                        VerifySecurityQuestionViewModel.DisplayMessage = StringTable.Security.PasswordMessages.ManualPasswordRetrievalMessage
                        VerifySecurityQuestionViewModel.PasswordRetrievalType = VerifySecurityQuestionVM.PasswordRetrievalTypes.Manual
                        ShowValidationErrorSummaryPopup = False
                        ForgotPasswordActive = True
                        PopupTitle = StringTable.Security.PasswordMessages.PasswordRetrievalTitle
                    End If
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A history record is written only when the login service finds a navigation page for
    ''' "LoginView". Otherwise nothing is recorded. The IP address reported by the login service is
    ''' stored with the record.
    ''' </summary>
    Private Sub AddLoginHistory(ByVal appUserId As Integer?, ByVal userName As String, ByVal success As Boolean)
        ' Add record to the LoginHistory
        Dim lastaccessedpage As NavPage = DataServicesFactory.GetLoginDataservice.GetNavPageByView("LoginView")
        If lastaccessedpage IsNot Nothing Then
            Dim loginRecord As New LoginHistory With {.AppUserID = appUserId,
                .UserName = userName,
                .IsSuccessful = success,
                .LastAccessedNavPageID = lastaccessedpage.ID,
                .IPAddress = DataServicesFactory.GetLoginDataservice().GetIPAddress().ToString
            }
            DataServicesFactory.GetLoginDataservice.AddOrUpdateLoginHistory(loginRecord)
        End If
    End Sub

    Private Sub AlertCheckoutClinicsCheckIn()
        If DisconnectedParameters.Online Then
        End If
    End Sub
End Class
