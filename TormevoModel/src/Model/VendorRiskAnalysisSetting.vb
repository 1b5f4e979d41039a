Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis Setting record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysisSetting
        Inherits ModelBase

        Public Property RandomlySelectedActive As Boolean
        Public Property RandomlySelectedThreshold As Decimal
        Public Property LowVarianceInPriceName As String
        Public Property LowVarianceComparedToMaximumName As String
        Public Property HighPercentAtSamePriceName As Decimal
        Public Property HighVarianceInFormulaPriceName As String
        Public Property HighAveragePriceInPeerGroupName As String
        Public Property HighAveragePriceComparedToMARName As String
        Public Property RedeemedPriceHigherThanListPriceName As String
        Public Property HighPercentOfHighPricedchecksName As Decimal
        Public Property HighVolumeOfWICBusinessName As String
        Public Property LowVolumeOfWICBusinessName As String
        Public Property VolumeOfWICBusinessName As String
        Public Property InappropiateVolumeChangeName As String
        Public Property HighIncreaseInVolumeOverTimeName As String
        Public Property HighPercentOfGeographicAreaWICBusinessName As Decimal
        Public Property HighWICToTotalSalesRatioName As String
        Public Property HighWICToSNAPRatioName As String
        Public Property HighWICPlusSNAPToTotalSalesRatioName As String
        Public Property MultipleParticipantComplaintsName As String
        Public Property CountOfSalesOutsideServiceAreaName As String
        Public Property TotalSalesOutsideServiceAreaName As Decimal
        Public Property HighHealthRiskRedemptionName As String
        Public Property ConsecutiveCheckNumbersName As String
        Public Property HighPercentOfManualFoodInstrumentsName As Decimal
        Public Property ExcessiveNumberOfCheckErrorsName As String
        Public Property VendorWithSanctionsName As String
        Public Property RecordedInvestigationsName As String
        Public Property AssociationsWithKnownViolatorsName As String
        Public Property OwnershipsWithKnownViolatorsName As String
    End Class
End Namespace
