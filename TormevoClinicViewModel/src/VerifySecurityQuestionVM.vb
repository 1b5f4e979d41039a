' Drives the forgot-password check: assigning UserName looks up that user's security question, and
' the OK command authenticates the name with the typed Answer. Match, aging, first-use, reset and
' near-expiry codes navigate to ChangePasswordView with a ChangePasswordVM flagged ForgotPassword,
' then publish UserLogingInEvent with True. Lockout, deactivation, invalid-answer and unknown-user
' codes add a LoginValidation error and show the error summary popup. UserName and Answer must
' both be set before OK runs, and Cancel only clears IsActive.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class VerifySecurityQuestionVM
    Inherits ViewModelBase

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Public Properties"

    Private m_UserName As String
    ''' <summary>
    ''' Every assignment, even of the same name, raises UserName and then queries the security data
    ''' service, so SecurityQuestion follows the latest name entered.
    ''' </summary>
    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
            RaisePropertyChanged("UserName")
            ' If no question is found for the name, SecurityQuestion is cleared.
            Dim objSecurityQuestion As SecurityQuestion
            objSecurityQuestion = DataServicesFactory.GetSecurityDataservice.GetSecurityQuestion(Value)
            If objSecurityQuestion Is Nothing Then
                SecurityQuestion = Nothing
                Return
            End If
            SecurityQuestion = objSecurityQuestion.Question
        End Set
    End Property

    Private m_SecurityQuestion As String
    Public Property SecurityQuestion() As String
        Get
            Return m_SecurityQuestion
        End Get
        Set(ByVal Value As String)
            m_SecurityQuestion = Value
            RaisePropertyChanged("SecurityQuestion")
        End Set
    End Property

    Private m_Answer As String
    Public Property Answer() As String
        Get
            Return m_Answer
        End Get
        Set(ByVal Value As String)
            m_Answer = Value
            RaisePropertyChanged("Answer")
        End Set
    End Property

    Private m_IsActive As Boolean = False
    Public Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal Value As Boolean)
            m_IsActive = Value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Private m_PasswordRetrievalType As PasswordRetrievalTypes
    Public Property PasswordRetrievalType() As PasswordRetrievalTypes
        Get
            Return m_PasswordRetrievalType
        End Get
        Set(ByVal Value As PasswordRetrievalTypes)
            m_PasswordRetrievalType = Value
            RaisePropertyChanged("PasswordRetrievalType")
        End Set
    End Property
    Public Enum PasswordRetrievalTypes
        Internal = 0
        Manual = 1
        Url = 2
    End Enum
    Private m_PasswordRetrievalUrl As String
    Public Property PasswordRetrievalUrl() As String
        Get
            Return m_PasswordRetrievalUrl
        End Get
        Set(ByVal Value As String)
            m_PasswordRetrievalUrl = Value
            RaisePropertyChanged("PasswordRetrievalUrl")
        End Set
    End Property

    Private m_DisplayMessage As String
    Public Property DisplayMessage() As String
        Get
            Return m_DisplayMessage
        End Get
        Set(ByVal Value As String)
            m_DisplayMessage = Value
            RaisePropertyChanged("DisplayMessage")
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new RelayCommand bound to OnOKActivated, so the command carries no state
    ''' between reads.
    ''' </summary>
    Public ReadOnly Property OKCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOKActivated)
        End Get
    End Property

    ''' <summary>
    ''' Ignores its argument. Earlier errors are cleared first so the popup reflects only this
    ''' attempt.
    ''' </summary>
    Protected Overridable Sub OnOKActivated(ByVal Value As Object)
        ClearAllValidationErrors()

        Dim securityQuestionAuthenticateResult As AppUser.ReturnCode
        Dim securityQuestionAuthenticateStatus As AssociatedLocationStatus
        ' Fetched once and reused by the three branches that navigate.
        Dim navEventService As NavigateEvent = EventAggregatorService.EventService.GetEvent(Of NavigateEvent)()

        Dim securityConfig As New SecurityConfiguration
        Dim currentDate As Date
        currentDate = Tormevo.Model.TormevoDate.Today.Date

        ' The Select below branches on the code this call leaves in
        ' securityQuestionAuthenticateResult. The returned status is passed to each
        ' ChangePasswordVM created below.
        Dim userFromSecurityQuestion As AppUser = AppUser.AuthenticateUserBySecurityQuestion(UserName, Answer, securityQuestionAuthenticateResult, securityQuestionAuthenticateStatus)

        Select Case securityQuestionAuthenticateResult
            ' A match and password aging are both treated as success. Permissions are refreshed
            ' before navigating, and the login event is published after the change-password view
            ' is requested.
            Case AppUser.ReturnCode.SecurityQuestionMatch, AppUser.ReturnCode.PasswordAging
                PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.SecurityQuestionValidationSuccessful)
                SelectClinicVM.UpdateAppUserPermissions()
                ' The first argument is True in every ChangePasswordVM built here, and
                ' ForgotPassword is set on each one before it is published as the DataContext.
                Dim changePasswordViewModel As New ChangePasswordVM(True, securityQuestionAuthenticateStatus)
                changePasswordViewModel.ForgotPassword = True
                navEventService.Publish(New NavigationPayload With {.Destination = "ChangePasswordView", .DataContext = changePasswordViewModel})
                EventAggregatorService.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)

                Exit Select

            Case AppUser.ReturnCode.InvalidSecurityQuestion

                Dim validationMessage As String = StringTable.Security.LoginValidationStatusMessage.InvalidSecurityQuestion
                ' Remaining attempts are MaximumFailedAttempts minus the user's FailedAttempts, so
                ' this branch needs a returned user. Replace is case-sensitive, so swapping
                ' "attempts" leaves the "FailedAttempts" placeholder intact. With 5 allowed and 4
                ' failed, the text uses the singular and ends "1.", and "/n" markers become line
                ' breaks.
                If AppUser.SecurityConfiguration.MaximumFailedAttempts - userFromSecurityQuestion.FailedAttempts = 1 Then
                    validationMessage = validationMessage.Replace("attempts", "attempt")
                End If
                AddValidationError("LoginValidation", validationMessage.Replace("FailedAttempts", (AppUser.SecurityConfiguration.MaximumFailedAttempts - userFromSecurityQuestion.FailedAttempts).ToString & ".").Replace("/n", Environment.NewLine), MessageType.Erratum)
                ShowValidationErrorSummaryPopup = True

                Exit Select
            Case AppUser.ReturnCode.AccountLockedOut
                ' Shows the full configured wait, not the time still left.
                AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountLockedOut.Replace("ReattemptWaitPeriodInMinutes", AppUser.SecurityConfiguration.ReattemptWaitPeriodInMinutes.ToString), MessageType.Erratum)
                ShowValidationErrorSummaryPopup = True
                Exit Select
            Case AppUser.ReturnCode.AccountLockoutWaitTime
                ' This uses the whole minutes elapsed since LastLoginDate, measured from the
                ' current time. For example, a 30-minute wait with 12 minutes elapsed
                ' gives 18.
                Dim minutesRemaining As Integer = AppUser.SecurityConfiguration.ReattemptWaitPeriodInMinutes - CInt(Math.Floor(Date.Now.Subtract(userFromSecurityQuestion.LastLoginDate).TotalMinutes))
                ' Here the same placeholder is filled with the remaining minutes. Math.Floor
                ' counts 12.9 minutes elapsed as 12, and a wait that has already passed gives zero
                ' or less.
                AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountLockOutWaitTimeNotice.Replace("ReattemptWaitPeriodInMinutes", minutesRemaining.ToString), MessageType.Erratum)
                ShowValidationErrorSummaryPopup = True
                Exit Select
            ' Unlike the first branch, permissions are not refreshed here. The displayed name
            ' comes from AppUser.LoggedInUser, which must already be set when this code is
            ' returned.
            Case AppUser.ReturnCode.InitialUse, AppUser.ReturnCode.PasswordReset
                PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.FirstTimeLogin)
                LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                Dim changePasswordViewModel As New ChangePasswordVM(True, securityQuestionAuthenticateStatus)
                changePasswordViewModel.ForgotPassword = True
                navEventService.Publish(New NavigationPayload With {.Destination = "ChangePasswordView", .DataContext = changePasswordViewModel})

                EventAggregatorService.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)
                Exit Select
            Case AppUser.ReturnCode.AccountDeActivated
                AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.AccountDeActivated, MessageType.Erratum)
                ShowValidationErrorSummaryPopup = True
                Exit Select
            Case AppUser.ReturnCode.GoodPasswordNearingExpiration
                Dim passwordexpirydate As Date
                passwordexpirydate = userFromSecurityQuestion.PasswordExpiryDate
                ' TimeSpan.Days truncates toward zero, so an expiry one day back gives -1 and the
                ' expired message, while half a day back gives 0. Any count of zero or more posts
                ' the expiring-today message.
                Dim daysToExpire As Integer = passwordexpirydate.Subtract(Tormevo.Model.TormevoDate.Today.Date).Days
                If daysToExpire < 0 Then
                    PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.PasswordAlreadyExpired)
                Else
                    PostStatusMessage(StringTable.Security.LoginValidationStatusMessage.PasswordExpiringToday)
                End If
                LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName
                Dim changePasswordViewModel As New ChangePasswordVM(True, securityQuestionAuthenticateStatus)
                changePasswordViewModel.ForgotPassword = True
                navEventService.Publish(New NavigationPayload With {.Destination = "ChangePasswordView", .DataContext = changePasswordViewModel})
                EventAggregatorService.EventService.GetEvent(Of UserLogingInEvent)().Publish(True)
                Exit Select
            Case AppUser.ReturnCode.UserDoesNotExist
                AddValidationError("LoginValidation", StringTable.Security.LoginValidationStatusMessage.UserDoesNotExists, MessageType.Erratum)
                ShowValidationErrorSummaryPopup = True
                Exit Select
            ' Codes not listed above leave the view unchanged, with no message or popup.
            Case Else
                Exit Select
        End Select

    End Sub


    ''' <summary>
    ''' Rebuilt on each read, like OKCommand.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get

            Return New RelayCommand(AddressOf OnCancelActivated)
        End Get
    End Property
    ''' <summary>
    ''' Leaves UserName, Answer and any validation errors as they were.
    ''' </summary>
    Protected Overridable Sub OnCancelActivated(ByVal Value As Object)
        IsActive = False
    End Sub
#End Region

End Class
