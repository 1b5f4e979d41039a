Namespace Tormevo.Model

    ''' <summary>
    ''' App user record, as the view models read it.
    ''' </summary>
    Partial Public Class AppUser
        Inherits ModelBase

        ''' <summary>
        ''' The user signed in to this session; Nothing until sign-in.
        ''' </summary>
        Public Shared Property LoggedInUser As AppUser

        ''' <summary>
        ''' ID of the signed-in user, 0 when nobody is signed in.
        ''' </summary>
        Public Shared ReadOnly Property LoggedInUserID As Integer
            Get
                Return If(LoggedInUser Is Nothing, 0, LoggedInUser.ID)
            End Get
        End Property

        ''' <summary>
        ''' The work location chosen at sign-in: a clinic, a local agency or the state agency.
        ''' </summary>
        Public Shared Property SelectedClinicLocation As Clinic
        Public Shared Property SelectedLocalAgency As LocalAgency
        Public Shared Property SelectedStateAgency As StateAgency

        Public Property AppUserTypeID As Integer
        Public Property DefaultClinicID As Integer?
        Public Property EndDate As Date
        Public Property FailedAttempts As Integer
        Public Property FirstName As String
        Public Property GUID As String
        Public Property InactivatedByAppUserID As Integer
        Public Property InactivationReason As String
        Public Property InactiveDate As Date
        Public Property InternalAuthentication As Boolean?
        Public Property IsAccountLocked As Boolean
        Public Property IsActive As Boolean
        Public Property IsArchived As Boolean
        Public Property IsPasswordReset As Boolean
        Public Property LastLoginDate As Date?
        Public Property LastName As String
        Public Property Password As String
        Public Property PasswordExpiryDate As Date?
        Public Property Person As Person
        Public Property SecurityQuestionAnswer As String
        Public Property SecurityQuestionID As Integer?
        Public Property StartDate As Date
        Public Property UserName As String


        ''' <summary>
        ''' The user's profile at the external sign-in service: (the profile, True when found, the
        ''' error text when not found, True when the profile is active). With RequireGUID, a profile
        ''' kept under another GUID is not the user's.
        ''' </summary>
        Public Shared Function GetExternalUserProfileInformation(UserName As String, GUID As String, RequireGUID As Boolean) As Tuple(Of UserProfileResponse, Boolean, String, Boolean)
            Dim _Profile = DataServicesFactory.GetSecurityDataservice().GetExternalUserProfile(UserName)
            If _Profile IsNot Nothing AndAlso RequireGUID AndAlso Not String.Equals(_Profile.GUID, GUID, StringComparison.OrdinalIgnoreCase) Then _Profile = Nothing
            If _Profile Is Nothing Then
                Return Tuple.Create(CType(Nothing, UserProfileResponse), False, "No external profile was found for " & UserName & ".", False)
            End If
            Return Tuple.Create(_Profile, True, CType(Nothing, String), _Profile.IsActive)
        End Function
    End Class

End Namespace
