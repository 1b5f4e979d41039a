Namespace Tormevo.Model

    ''' <summary>
    ''' App user app role clinic record, as the view models read it.
    ''' </summary>
    Public Class AppUserAppRoleClinic
        Inherits ModelBase

        Public Property AppRole As AppRole
        Public Property AppRoleID As Integer
        Public Property AppUser As AppUser
        Public Property AppUserID As Integer
        ''' <summary>
        ''' GetLoggedInUserLocations reads these three IDs as levels. A row with a ClinicID assigns
        ''' that clinic. A LocalAgencyID without a ClinicID assigns the whole agency. A
        ''' StateAgencyID alone assigns the whole state agency.
        ''' </summary>
        Public Property ClinicID As Integer?
        Public Property FTE As String
        Public Property LocalAgencyID As Integer?
        Public Property StateAgencyID As Integer?

        Public Shared Function GetAppUserAppRoleClinicsByUserSystemID(AppUserID As Integer) As List(Of AppUserAppRoleClinic)
            Return DataServicesFactory.GetSecurityDataservice().GetAllAppUserAppRoleClinicByAppUserID(AppUserID)
        End Function

        ''' <summary>
        ''' The service's location query takes the local agency ID as its second argument and the
        ''' clinic ID as its third. Each helper passes Nothing for the arguments it doesn't filter
        ''' on.
        ''' </summary>
        Public Shared Function GetAppUserAppRoleClinicsByClinic(ClinicID As Integer) As List(Of AppUserAppRoleClinic)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicsByLocation(Nothing, Nothing, ClinicID)
        End Function

        Public Shared Function GetAppUserAppRoleClinicsByLocalAgency(LocalAgencyID As Integer) As List(Of AppUserAppRoleClinic)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserAppRoleClinicsByLocation(Nothing, LocalAgencyID, Nothing)
        End Function

        ''' <summary>Saves the assignments (new ones get IDs); returns their IDs in order.</summary>
        Public Shared Function SaveOrUpdateAppUserAppRoleClinics(AppUserAppRoleClinics As List(Of AppUserAppRoleClinic)) As List(Of Integer)
            Return DataServicesFactory.GetSecurityDataservice().SaveAppUserAppRoleClinics(AppUserAppRoleClinics)
        End Function

        ''' <summary>
        ''' Only the IDs of the given rows reach the service. A Nothing list makes the Select call
        ''' throw before anything is deleted.
        ''' </summary>
        Public Shared Sub DeleteAppUserAppRoleClinics(AppUserAppRoleClinics As List(Of AppUserAppRoleClinic))
            DataServicesFactory.GetSecurityDataservice().DeleteAppUserAppRoleClinics(AppUserAppRoleClinics.Select(Function(a) a.ID).ToList())
        End Sub

    End Class

End Namespace
