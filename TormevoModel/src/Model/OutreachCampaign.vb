Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaign
        Inherits ModelBase

        Public Shared Function SearchOutreachCampaigns(SearchCriteria As OutreachCampaignSearchCriteria) As List(Of OutreachCampaign)
            Return DataServicesFactory.GetCommonDataService().SearchOutreachCampaigns(SearchCriteria)
        End Function

        ''' <summary>Saves the campaign (a new one gets its ID).</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetCommonDataService().SaveOutreachCampaign(Me)
        End Sub

        ''' <summary>The campaign name.</summary>
        Public Property Name As String

        ''' <summary>What the campaign is about.</summary>
        Public Property Description As String

        ''' <summary>When the campaign starts.</summary>
        Public Property StartDate As Date?

        ''' <summary>The state agency running the campaign.</summary>
        Public Property StateAgencyID As Integer?

        ''' <summary>The local agency running the campaign, if any.</summary>
        Public Property LocalAgencyID As Integer?

        ''' <summary>The clinic running the campaign, if any.</summary>
        Public Property ClinicID As Integer?

    End Class
End Namespace
