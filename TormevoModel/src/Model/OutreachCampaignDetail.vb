Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign Detail record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaignDetail
        Public Property MessageBoxVM As Object
    End Class
End Namespace
