Namespace Tormevo.Model

    ''' <summary>
    ''' A user's profile as the external sign-in service keeps it: the account it belongs to (user
    ''' name and GUID), the person's name and e-mail address, and whether the account is active.
    ''' </summary>
    Public Class UserProfileResponse

        Public Property UserName As String
        Public Property GUID As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
        Public Property IsActive As Boolean

    End Class

End Namespace
