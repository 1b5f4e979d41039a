Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Outreach Organization Site Type lookup value, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationSiteType
        Inherits LookupBase
    End Class
End Namespace
