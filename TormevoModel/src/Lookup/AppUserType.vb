Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' App user type lookup item.
    ''' </summary>
    Public Class AppUserType
        Inherits LookupBase

    End Class

End Namespace
