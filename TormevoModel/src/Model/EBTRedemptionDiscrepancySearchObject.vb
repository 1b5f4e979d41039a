Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption discrepancy search object: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class EBTRedemptionDiscrepancySearchObject

        Public Property Description As String
        Public Property FamilyWicID As Integer
        Public Property ID As Integer
        Public Property MockParticipantID As Integer?
        Public Property RedemptionTransaction As EBTRedemptionTransaction

    End Class

End Namespace
