Namespace Tormevo.Model
    ''' <summary>
    ''' Outreach Campaign Activity record, as the view models read it.
    ''' </summary>
    Public Class OutreachCampaignActivity
        Inherits ModelBase

        Public Property OutreachCampaignID As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property ManagerName As String
    End Class
End Namespace
