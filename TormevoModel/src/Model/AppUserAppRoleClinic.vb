Namespace Tormevo.Model

    ''' <summary>
    ''' App user app role clinic record, as the view models read it.
    ''' </summary>
    Public Class AppUserAppRoleClinic
        Inherits ModelBase

    End Class

End Namespace
