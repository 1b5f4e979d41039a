Namespace Tormevo.Model

    ''' <summary>
    ''' Security look-ups that are not about one user: the roles held at a location, every role, and the
    ''' external-authentication switches of the server's configuration.
    ''' </summary>
    Public Class SecurityModule

        ''' <summary>Permission codes of the case-file screens (see SecurityCodes.vb for the numbering).</summary>
        Public Const CaseFile As Integer = 900601
        Public Const CaseInvestigator As Integer = 900602

        ''' <summary>Staff sign in through the external identity provider (configuration value PerformExternalAuthentication).</summary>
        Public Shared ReadOnly Property PerformExternalAuthentication As Boolean
            Get
                Return ConfigurationFlag("PerformExternalAuthentication")
            End Get
        End Property

        ''' <summary>Non-staff users (vendors, participants) sign in externally too (configuration value NonStaffAuthenticateExternal).</summary>
        Public Shared ReadOnly Property NonStaffAuthenticateExternal As Boolean
            Get
                Return ConfigurationFlag("NonStaffAuthenticateExternal")
            End Get
        End Property

        Private Shared Function ConfigurationFlag(Key As String) As Boolean
            Dim value As Boolean
            Return Boolean.TryParse(DataServicesFactory.GetSecurityDataservice().GetConfigurationValue(Key), value) AndAlso value
        End Function

        Public Shared Function GetAppRoles() As List(Of AppRole)
            Return AppRole.GetAllAppRoles()
        End Function

        Public Shared Function GetAppRolesByClinicID(ClinicID As Integer) As List(Of AppRole)
            Return RolesOf(DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicsByLocation(Nothing, Nothing, ClinicID))
        End Function

        Public Shared Function GetAppRolesByLocalAgencyID(LocalAgencyID As Integer) As List(Of AppRole)
            Return RolesOf(DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicsByLocation(Nothing, LocalAgencyID, Nothing))
        End Function

        Public Shared Function GetAppRolesByStateID(StateAgencyID As Integer) As List(Of AppRole)
            Return RolesOf(DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicsByLocation(StateAgencyID, Nothing, Nothing))
        End Function

        ''' <summary>The distinct roles of those assignments, by name.</summary>
        Private Shared Function RolesOf(Assignments As List(Of AppUserAppRoleClinic)) As List(Of AppRole)
            Dim roleIDs = Assignments.Select(Function(a) a.AppRoleID).Distinct().ToList()
            Return AppRole.GetAllAppRoles().Where(Function(r) roleIDs.Contains(r.ID)).OrderBy(Function(r) r.Name).ToList()
        End Function

        ''' <summary>The child permissions of the permission of that code; none when no permission has the code.</summary>
        Public Shared Function GetAllAppPermissionsByParentCode(ParentCode As Integer) As List(Of AppPermission)
            Dim permissions = DataServicesFactory.GetSecurityDataservice().GetAllAppPermissionsAndSystemTasks()
            Dim parentIDs = permissions.Where(Function(p) p.AppPermissionCode = CStr(ParentCode)).Select(Function(p) p.ID).ToList()
            Return permissions.Where(Function(p) parentIDs.Contains(p.AppPermissionParentID)).ToList()
        End Function

    End Class

End Namespace
