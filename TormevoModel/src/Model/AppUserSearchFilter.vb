Namespace Tormevo.Model

    ''' <summary>
    ''' App user search filter: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppUserSearchFilter

        Public Property ActiveUsersOnly As Boolean
        Public Property ArchivedUsersOnly As Boolean
        Public Property EmailAddress As String
        Public Property FirstName As String
        Public Property GetClinicUsers As Boolean
        Public Property GetLocalAgencyUsers As Boolean
        Public Property GetStateUsers As Boolean
        Public Property IsFirstNameExact As Boolean
        Public Property IsLastNameExact As Boolean
        Public Property IsUserIDExact As Boolean
        Public Property LastName As String
        Public Property LockedUsersOnly As Boolean
        ''' <summary>The user types the searching user may see; none means any type.</summary>
        Public Property ManageableAppUserTypeIDs As List(Of Integer)
        Public Property SelectedAppRoleID As Integer
        Public Property SelectedAppUserTypeID As Integer
        Public Property SelectedClinicIds As List(Of Integer)
        Public Property SelectedLocalAgencyIds As List(Of Integer)
        Public Property SelectedStateAgencyId As Integer
        Public Property UserID As String

        ' The page asked for; the model cuts it from what the service finds.
        <IgnoreDataMember>
        Public Property SortFields As List(Of SortDescription)
        <IgnoreDataMember>
        Public Property StartRecord As Integer
        <IgnoreDataMember>
        Public Property TakeRecordCount As Integer

    End Class

End Namespace
