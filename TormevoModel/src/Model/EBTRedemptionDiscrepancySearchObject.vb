Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption discrepancy search object: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class EBTRedemptionDiscrepancySearchObject

    End Class

End Namespace
