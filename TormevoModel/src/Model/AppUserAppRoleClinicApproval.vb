Namespace Tormevo.Model

    ''' <summary>
    ''' App user app role clinic approval record, as the view models read it.
    ''' </summary>
    Public Class AppUserAppRoleClinicApproval
        Inherits ModelBase

    End Class

End Namespace
