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
        Public Property ClinicID As Integer?
        Public Property FTE As String
        Public Property LocalAgencyID As Integer?
        Public Property StateAgencyID As Integer?

    End Class

End Namespace
