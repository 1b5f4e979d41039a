Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Outreach Organization Type lookup value, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationType
        Inherits LookupBase
    End Class
End Namespace
