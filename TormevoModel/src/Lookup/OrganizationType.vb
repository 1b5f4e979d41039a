Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Organization Type lookup value, as the view models read it.
    ''' </summary>
    Public Class OrganizationType
        Inherits LookupBase
    End Class
End Namespace
