Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaignSearchCriteria
        Inherits ModelBase

        Public Property StartDate As Date?
        Public Property LocalAgencyIDs As List(Of Integer)
        Public Property ClinicIDs As List(Of Integer)
        Public Property StateAgencyID As Integer?
        Public Property Name As String
        Public Property Description As String
    End Class
End Namespace
