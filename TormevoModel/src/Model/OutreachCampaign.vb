Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaign
        Public Shared Function SearchOutreachCampaigns(SearchCriteria As Object) As List(Of OutreachCampaign)
            Return DataServicesFactory.GetCommonDataService().SearchOutreachCampaigns(SearchCriteria)
        End Function
    End Class
End Namespace
