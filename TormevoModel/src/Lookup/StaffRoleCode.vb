Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Staff Role Code lookup value, as the view models read it.
    ''' </summary>
    Public Class StaffRoleCode
        Inherits LookupBase
    End Class
End Namespace
