Namespace Tormevo.Model

    ''' <summary>
    ''' App user app role clinic approval record, as the view models read it.
    ''' </summary>
    Public Class AppUserAppRoleClinicApproval
        Inherits ModelBase

        Public Property AppRole As AppRole
        Public Property AppRoleID As Integer
        Public Property AppUser As AppUser
        Public Property AppUserID As Integer
        Public Property ClinicID As Integer
        Public Property FTE As String
        Public Property IsDenied As Boolean
        Public Property LocalAgencyID As Integer
        Public Property StateAgencyID As Integer
        ''' <summary>Why the approval was denied (set with IsDenied).</summary>
        Public Property DeniedReason As String


        Public Shared Function GetAppUserAppRoleClinicApprovalsByUserSystemID(AppUserID As Integer) As List(Of AppUserAppRoleClinicApproval)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicApprovals(AppUserID, Nothing, Nothing)
        End Function

        Public Shared Function GetAppUserAppRoleClinicApprovalsByLocalAgency(LocalAgencyID As Integer) As List(Of AppUserAppRoleClinicApproval)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicApprovals(Nothing, LocalAgencyID, Nothing)
        End Function

        Public Shared Function GetAppUserAppRoleClinicApprovalsByClinic(ClinicID As Integer) As List(Of AppUserAppRoleClinicApproval)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicApprovals(Nothing, Nothing, ClinicID)
        End Function

        ''' <summary>Drops the approvals (once they are turned into assigned roles, or withdrawn).</summary>
        Public Shared Sub DeleteAppUserAppRoleClinicApprovals(Approvals As List(Of AppUserAppRoleClinicApproval))
            DataServicesFactory.GetSecurityDataservice().DeleteAppUserAppRoleClinicApprovals(Approvals.Select(Function(_A) _A.ID).ToList())
        End Sub

        ''' <summary>Stores the approvals (new ones get IDs); one status message per approval, in order, with its ID.</summary>
        Public Shared Function SaveOrUpdateAppUserAppRoleClinicApprovals(Approvals As List(Of AppUserAppRoleClinicApproval)) As List(Of UpdateRecordStatusMessage)
            Return DataServicesFactory.GetSecurityDataservice().SaveAppUserAppRoleClinicApprovals(Approvals)
        End Function

    End Class

End Namespace
