Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' App user type lookup item.
    ''' </summary>
    Public Class AppUserType
        Inherits LookupBase

        ''' <summary>Every user type of the configuration but the system user (ID 1).</summary>
        Public Shared Function GetAppUserTypeNoSystemUser() As IList(Of AppUserType)
            Return Configuration.Current.AppUserTypes.Where(Function(_T) _T.ID <> 1).ToList()
        End Function

    End Class

End Namespace
