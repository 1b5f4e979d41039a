Namespace Tormevo.Model
    ''' <summary>
    ''' Role Approval record, as the view models read it.
    ''' </summary>
    Public Class RoleApproval
        Public Property UserID As String
        Public Property ExactUserID As Boolean
        Public Property FirstName As String
        Public Property ExactFirstName As Boolean
        Public Property LastName As String
        Public Property ExactLastName As Boolean
        Public Property Roles As IList(Of AppRole)
        Public Property Locals As List(Of LocalAgency)

        ''' <summary>The role approval of that ID; Nothing when there is none.</summary>
        Public Function GetApprovalByID(ID As Integer) As AppUserAppRoleClinicApproval
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicApprovalByID(ID)
        End Function

        ''' <summary>
        ''' Loads the lists the approvals are searched by: the active roles (Roles) and the local
        ''' agencies of the signed-in user's state agency (Locals).
        ''' </summary>
        Public Sub UpdateLocatonLists()
            Roles = AppRole.GetAllAppRoles().Where(Function(_R) _R.IsActive).OrderBy(Function(_R) _R.Name).ToList()
            Locals = LocalAgency.GetLocalAgenciesByStateAgencyID(AppUser.GetStateAgencyID()).OrderBy(Function(_L) _L.DisplayName).ToList()
        End Sub

        ''' <summary>
        ''' The role approvals still pending (not denied) that pass the search: the user's name,
        ''' first and last name (exactly, or starting with, any case), the roles (none: any role)
        ''' and the locations. With no location given every location passes; else a state-level
        ''' approval passes when IncludeStateLevel is set, an agency-level one when its agency is
        ''' among LocalAgencyIDs, and a clinic-level one when its clinic is among ClinicIDs (or,
        ''' with no clinic given, when its agency is among LocalAgencyIDs).
        ''' </summary>
        Public Function GetList(LocalAgencyIDs As List(Of Integer), ClinicIDs As List(Of Integer), AppRoleIDs As List(Of Integer), IncludeStateLevel As Boolean) As IList(Of AppUserAppRoleClinicApproval)
            Dim anyLocation As Boolean = Not IncludeStateLevel AndAlso LocalAgencyIDs.Count = 0 AndAlso ClinicIDs.Count = 0
            Dim result As New List(Of AppUserAppRoleClinicApproval)
            For Each _A In DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicApprovals(Nothing, Nothing, Nothing).Where(Function(_X) Not _X.IsDenied)
                If AppRoleIDs.Count > 0 AndAlso Not AppRoleIDs.Contains(_A.AppRoleID) Then Continue For
                If Not anyLocation Then
                    Dim passes As Boolean
                    If _A.ClinicID = 0 AndAlso _A.LocalAgencyID = 0 Then
                        passes = IncludeStateLevel
                    ElseIf _A.ClinicID = 0 Then
                        passes = LocalAgencyIDs.Contains(_A.LocalAgencyID)
                    Else
                        passes = ClinicIDs.Contains(_A.ClinicID) OrElse (ClinicIDs.Count = 0 AndAlso LocalAgencyIDs.Contains(_A.LocalAgencyID))
                    End If
                    If Not passes Then Continue For
                End If
                If _A.AppUser Is Nothing Then _A.AppUser = AppUser.GetUser(_A.AppUserID)
                If _A.AppRole Is Nothing Then _A.AppRole = AppRole.GetAllAppRoles().FirstOrDefault(Function(_R) _R.ID = _A.AppRoleID)
                If _A.AppUser Is Nothing OrElse Not Matches(_A.AppUser.UserName, UserID, ExactUserID) OrElse
                   Not Matches(_A.AppUser.FirstName, FirstName, ExactFirstName) OrElse Not Matches(_A.AppUser.LastName, LastName, ExactLastName) Then Continue For
                result.Add(_A)
            Next
            Return result
        End Function

        Private Shared Function Matches(Value As String, Filter As String, Exact As Boolean) As Boolean
            If String.IsNullOrWhiteSpace(Filter) Then Return True
            If Value Is Nothing Then Return False
            If Exact Then Return String.Equals(Value, Filter.Trim(), StringComparison.OrdinalIgnoreCase)
            Return Value.StartsWith(Filter.Trim(), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Turns the approvals into the users' assigned roles (AppUserAppRoleClinic, at the same
        ''' location, with the same FTE) and drops them from the pending approvals.
        ''' </summary>
        Public Sub ApproveRoles(Approvals As IList(Of AppUserAppRoleClinicApproval))
            If Approvals Is Nothing OrElse Approvals.Count = 0 Then Return
            Dim assigned As List(Of AppUserAppRoleClinic) = Approvals.Select(Function(_A) New AppUserAppRoleClinic With {
                .AppRoleID = _A.AppRoleID,
                .AppUserID = _A.AppUserID,
                .FTE = _A.FTE,
                .StateAgencyID = If(_A.StateAgencyID = 0, CType(Nothing, Integer?), _A.StateAgencyID),
                .LocalAgencyID = If(_A.LocalAgencyID = 0, CType(Nothing, Integer?), _A.LocalAgencyID),
                .ClinicID = If(_A.ClinicID = 0, CType(Nothing, Integer?), _A.ClinicID)}).ToList()
            AppUserAppRoleClinic.SaveOrUpdateAppUserAppRoleClinics(assigned)
            AppUserAppRoleClinicApproval.DeleteAppUserAppRoleClinicApprovals(Approvals.ToList())
        End Sub
    End Class
End Namespace
