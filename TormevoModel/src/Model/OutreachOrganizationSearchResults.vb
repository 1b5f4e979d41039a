Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization Search Results record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationSearchResults
        Public Property OutreachOrganizationID As Integer
    End Class
End Namespace
