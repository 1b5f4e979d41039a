Namespace Tormevo.Model

    ''' <summary>
    ''' App user record, as the view models read it.
    ''' </summary>
    Public Class AppUser
        Inherits ModelBase

    End Class

End Namespace
