Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Outreach Individual Communication Preference lookup value, as the view models read it.
    ''' </summary>
    Public Class OutreachIndividualCommunicationPreference
        Inherits LookupBase
    End Class
End Namespace
