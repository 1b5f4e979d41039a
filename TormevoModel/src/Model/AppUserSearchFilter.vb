Namespace Tormevo.Model

    ''' <summary>
    ''' App user search filter: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppUserSearchFilter

        Public Property ActiveUsersOnly As String
        Public Property ArchivedUsersOnly As String
        Public Property FirstName As String
        Public Property IsFirstNameExact As Boolean
        Public Property IsLastNameExact As Boolean
        Public Property IsUserIDExact As Boolean
        Public Property LastName As String
        Public Property LockedUsersOnly As String
        Public Property ManageableAppUserTypeIDs As String
        Public Property SelectedAppRoleID As Integer
        Public Property UserID As Integer

    End Class

End Namespace
