Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Organization Search Results record, as the view models read it.
    ''' </summary>
    Public Class OutreachOrganizationSearchResults
        Public Property OutreachOrganizationID As Integer
        ''' <summary>The organization name.</summary>
        Public Property Name As String

        ''' <summary>The organization type (lookup OutreachOrganizationType ID).</summary>
        Public Property OutreachOrganizationTypeID As Integer

    End Class
End Namespace
