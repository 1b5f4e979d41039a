Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update certification response: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateCertificationResponse

        Public Property IsAdjustBenefitPairsSuccessfullyCommunicated As Boolean
        Public Property IsEBAUpdateSuccessfullyCommunicated As Boolean
        Public Property IsSuccessfullyCommunicated As Boolean

    End Class

End Namespace
