Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaign
        Inherits ModelBase

        Public Shared Function SearchOutreachCampaigns(SearchCriteria As Object) As List(Of OutreachCampaign)
            Return DataServicesFactory.GetCommonDataService().SearchOutreachCampaigns(SearchCriteria)
        End Function

        ''' <summary>Saves the campaign (a new one gets its ID).</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetCommonDataService().SaveOutreachCampaign(Me)
        End Sub
    End Class
End Namespace
