Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaign
    End Class
End Namespace
