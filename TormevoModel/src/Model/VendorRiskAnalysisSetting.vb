Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis Setting record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysisSetting
        Inherits ModelBase

        ''' <summary>
        ''' Each indicator listed in RiskIndicators has a group of properties here: Name, Active,
        ''' Code, Order, Threshold, ToolTip and Weight. The groups are not laid out in indicator
        ''' order, and some members of a group are spelled differently from the group's Code
        ''' property. Only the Code properties are looked up by name at run time (GetRiskSettings
        ''' builds entry &amp; "Code"), so they are the only ones whose spelling must match the
        ''' array exactly.
        ''' </summary>
        Public Property RandomlySelectedActive As Boolean
        Public Property RandomlySelectedThreshold As Decimal?
        ''' <summary>
        ''' These display names cover indicators 1 to 28 and run in the same order as
        ''' RiskIndicators, from LowVarianceInPrice through OwnershipsWithKnownViolators. The names
        ''' of the last seven indicators sit beside their other properties further down.
        ''' </summary>
        Public Property LowVarianceInPriceName As String
        Public Property LowVarianceComparedToMaximumName As String
        Public Property HighPercentAtSamePriceName As String
        Public Property HighVarianceInFormulaPriceName As String
        Public Property HighAveragePriceInPeerGroupName As String
        Public Property HighAveragePriceComparedToMARName As String
        Public Property RedeemedPriceHigherThanListPriceName As String
        Public Property HighPercentOfHighPricedchecksName As String
        Public Property HighVolumeOfWICBusinessName As String
        Public Property LowVolumeOfWICBusinessName As String
        Public Property VolumeOfWICBusinessName As String
        Public Property InappropiateVolumeChangeName As String
        Public Property HighIncreaseInVolumeOverTimeName As String
        Public Property HighPercentOfGeographicAreaWICBusinessName As String
        Public Property HighWICToTotalSalesRatioName As String
        Public Property HighWICToSNAPRatioName As String
        Public Property HighWICPlusSNAPToTotalSalesRatioName As String
        Public Property MultipleParticipantComplaintsName As String
        Public Property CountOfSalesOutsideServiceAreaName As String
        Public Property TotalSalesOutsideServiceAreaName As String
        Public Property HighHealthRiskRedemptionName As String
        Public Property ConsecutiveCheckNumbersName As String
        Public Property HighPercentOfManualFoodInstrumentsName As String
        Public Property ExcessiveNumberOfCheckErrorsName As String
        Public Property VendorWithSanctionsName As String
        Public Property RecordedInvestigationsName As String
        Public Property AssociationsWithKnownViolatorsName As String
        Public Property OwnershipsWithKnownViolatorsName As String
        Public Property AssociationsWithKnownViolatorsActive As Boolean
        ''' <summary>
        ''' Indicator 27 (array index 26), so with CodeFormat "{0}" GetRiskSettings sets this to
        ''' "27". Whatever the data service loaded here is replaced by that call.
        ''' </summary>
        Public Property AssociationsWithKnownViolatorsCode As String
        Public Property AssociationsWithKnownViolatorsOrder As Integer
        Public Property AssociationsWithKnownViolatorsThreshold As Decimal?
        Public Property AssociationsWithKnownViolatorsToolTip As String
        Public Property AssociationsWithKnownViolatorsWeight As Decimal?
        Public Property ConsecutiveCheckNumbersActive As Boolean
        ''' <summary>
        ''' Indicator 22 (index 21): with CodeFormat "{0}" this becomes "22".
        ''' </summary>
        Public Property ConsecutiveCheckNumbersCode As String
        Public Property ConsecutiveCheckNumbersOrder As Integer
        Public Property ConsecutiveCheckNumbersThreshold As Decimal?
        Public Property ConsecutiveCheckNumbersToolTip As String
        Public Property ConsecutiveCheckNumbersWeight As Decimal?
        Public Property CountOfSalesOutsideServiceAreaActive As Boolean
        ''' <summary>
        ''' Indicator 19 (index 18): with CodeFormat "{0}" this becomes "19".
        ''' </summary>
        Public Property CountOfSalesOutsideServiceAreaCode As String
        Public Property CountOfSalesOutsideServiceAreaOrder As Integer
        Public Property CountOfSalesOutsideServiceAreaThreshold As Decimal?
        Public Property CountOfSalesOutsideServiceAreaToolTip As String
        Public Property CountOfSalesOutsideServiceAreaWeight As Decimal?
        ''' <summary>
        ''' Indicator 24 (index 23). This Code name matches the array entry
        ''' "ExcessiveNumberOfCheckErrors", so GetRiskSettings can set it; with CodeFormat "{0}" it
        ''' becomes "24".
        ''' </summary>
        Public Property ExcessiveNumberOfCheckErrorsCode As String
        Public Property ExcessiveNumberOfCheckErrorsToolTip As String
        ''' <summary>
        ''' These four members are bound directly and never looked up by name. Their spelling is
        ''' therefore independent of the RiskIndicators entry, and renaming them does not affect
        ''' GetRiskSettings.
        ''' </summary>
        Public Property ExcessiveNumberOfCheckErrosActive As Boolean
        Public Property ExcessiveNumberOfCheckErrosOrder As Integer
        Public Property ExcessiveNumberOfCheckErrosThreshold As Decimal?
        Public Property ExcessiveNumberOfCheckErrosWeight As Decimal?
        ''' <summary>
        ''' Like the Erros members above, these Active/Order/Threshold/Weight properties are used
        ''' directly, so their names differ from the HighAveragePriceComparedToMAR Code and ToolTip
        ''' without affecting the reflection lookup.
        ''' </summary>
        Public Property HighAverageComparedToMARActive As Boolean
        Public Property HighAverageComparedToMAROrder As Integer
        Public Property HighAverageComparedToMARThreshold As Decimal?
        Public Property HighAverageComparedToMARWeight As Decimal?
        ''' <summary>
        ''' Indicator 6 (index 5): with CodeFormat "{0}" this becomes "6".
        ''' </summary>
        Public Property HighAveragePriceComparedToMARCode As String
        Public Property HighAveragePriceComparedToMARToolTip As String
        ''' <summary>
        ''' Indicator 5 (index 4): with CodeFormat "{0}" this becomes "5".
        ''' </summary>
        Public Property HighAveragePriceInPeerGroupCode As String
        Public Property HighAveragePriceInPeerGroupToolTip As String
        Public Property HighAverageinPeerGroupActive As Boolean
        Public Property HighAverageinPeerGroupOrder As Integer
        ''' <summary>
        ''' This threshold, like several others below, is Integer? rather than Decimal?, so it holds
        ''' only whole numbers. Under Option Strict On, a Decimal must be converted explicitly
        ''' before it is stored here, and CInt(2.5D) gives 2 by banker's rounding.
        ''' </summary>
        Public Property HighAverageinPeerGroupThreshold As Integer?
        Public Property HighAverageinPeerGroupWeight As Decimal?
        Public Property HighHealthRiskRedemptionActive As Boolean
        ''' <summary>
        ''' Indicator 21 (index 20): with CodeFormat "{0}" this becomes "21".
        ''' </summary>
        Public Property HighHealthRiskRedemptionCode As String
        Public Property HighHealthRiskRedemptionOrder As Integer
        Public Property HighHealthRiskRedemptionThreshold As Decimal?
        Public Property HighHealthRiskRedemptionToolTip As String
        Public Property HighHealthRiskRedemptionWeight As Decimal?
        Public Property HighIncreaseInVolumeOverTimeActive As Boolean
        ''' <summary>
        ''' Indicator 13 (index 12): with CodeFormat "{0}" this becomes "13".
        ''' </summary>
        Public Property HighIncreaseInVolumeOverTimeCode As String
        Public Property HighIncreaseInVolumeOverTimeOrder As Integer
        Public Property HighIncreaseInVolumeOverTimeThreshold As Integer?
        Public Property HighIncreaseInVolumeOverTimeToolTip As String
        Public Property HighIncreaseInVolumeOverTimeWeight As Decimal?
        Public Property HighPercentAtSamePriceActive As Boolean
        ''' <summary>
        ''' Indicator 3 (index 2): with CodeFormat "{0}" this becomes "3".
        ''' </summary>
        Public Property HighPercentAtSamePriceCode As String
        Public Property HighPercentAtSamePriceOrder As Integer
        Public Property HighPercentAtSamePriceThreshold As Integer?
        Public Property HighPercentAtSamePriceToolTip As String
        Public Property HighPercentAtSamePriceWeight As Decimal?
        ''' <summary>
        ''' Indicator 14 (index 13). The Code uses "Area" in its name while the
        ''' Active/Order/Threshold/Weight below use "Areas". Only this singular spelling must stay
        ''' in step with the array.
        ''' </summary>
        Public Property HighPercentOfGeographicAreaWICBusinessCode As String
        Public Property HighPercentOfGeographicAreaWICBusinessToolTip As String
        Public Property HighPercentOfGeographicAreasWICBusinessActive As Boolean
        Public Property HighPercentOfGeographicAreasWICBusinessOrder As Integer
        Public Property HighPercentOfGeographicAreasWICBusinessThreshold As Integer?
        Public Property HighPercentOfGeographicAreasWICBusinessWeight As Decimal?
        ''' <summary>
        ''' Whether the "checks" part of a name is capitalised differs between these members and the
        ''' Code/ToolTip below. VB names are case-insensitive, and so is the lookup the data layer
        ''' uses by default, but GetType().GetProperty is case-sensitive for the Code name.
        ''' </summary>
        Public Property HighPercentOfHighPricedChecksActive As Boolean
        Public Property HighPercentOfHighPricedChecksOrder As Integer
        Public Property HighPercentOfHighPricedChecksThreshold As Integer?
        Public Property HighPercentOfHighPricedChecksWeight As Decimal?
        ''' <summary>
        ''' Indicator 8 (index 7): with CodeFormat "{0}" this becomes "8". The lower-case "checks"
        ''' must match the array entry, because the reflection lookup is case-sensitive.
        ''' </summary>
        Public Property HighPercentOfHighPricedchecksCode As String
        Public Property HighPercentOfHighPricedchecksToolTip As String
        Public Property HighPercentOfManualFoodInstrumentsActive As Boolean
        ''' <summary>
        ''' Indicator 23 (index 22): with CodeFormat "{0}" this becomes "23".
        ''' </summary>
        Public Property HighPercentOfManualFoodInstrumentsCode As String
        Public Property HighPercentOfManualFoodInstrumentsOrder As Integer
        Public Property HighPercentOfManualFoodInstrumentsThreshold As Decimal?
        Public Property HighPercentOfManualFoodInstrumentsToolTip As String
        Public Property HighPercentOfManualFoodInstrumentsWeight As Decimal?
        Public Property HighShelfPricesInPeerGroupActive As Boolean
        ''' <summary>
        ''' Indicator 33 (index 32), one of the seven whose Name is kept here rather than in the
        ''' block above; with CodeFormat "{0}" this becomes "33".
        ''' </summary>
        Public Property HighShelfPricesInPeerGroupCode As String
        Public Property HighShelfPricesInPeerGroupName As String
        Public Property HighShelfPricesInPeerGroupOrder As Integer
        Public Property HighShelfPricesInPeerGroupThreshold As Decimal?
        Public Property HighShelfPricesInPeerGroupToolTip As String
        Public Property HighShelfPricesInPeerGroupWeight As Decimal?
        Public Property HighVarianceInFormulaPriceActive As Boolean
        ''' <summary>
        ''' Indicator 4 (index 3): with CodeFormat "{0}" this becomes "4".
        ''' </summary>
        Public Property HighVarianceInFormulaPriceCode As String
        Public Property HighVarianceInFormulaPriceThreshold As Integer?
        Public Property HighVarianceInFormulaPriceToolTip As String
        Public Property HighVarianceInFormulaPriceWeight As Decimal?
        Public Property HighVarianceInOrderPriceOrder As Integer
        Public Property HighVolumeOfWICBusinessActive As Boolean
        ''' <summary>
        ''' Indicator 9 (index 8): with CodeFormat "{0}" this becomes "9".
        ''' </summary>
        Public Property HighVolumeOfWICBusinessCode As String
        Public Property HighVolumeOfWICBusinessOrder As Integer
        Public Property HighVolumeOfWICBusinessThreshold As Integer?
        Public Property HighVolumeOfWICBusinessToolTip As String
        Public Property HighVolumeOfWICBusinessWeight As Decimal?
        Public Property HighWICPlusSNAPToTotalSalesRatioActive As Boolean
        ''' <summary>
        ''' Indicator 17 (index 16): with CodeFormat "{0}" this becomes "17".
        ''' </summary>
        Public Property HighWICPlusSNAPToTotalSalesRatioCode As String
        Public Property HighWICPlusSNAPToTotalSalesRatioOrder As Integer
        Public Property HighWICPlusSNAPToTotalSalesRatioThreshold As Integer?
        Public Property HighWICPlusSNAPToTotalSalesRatioToolTip As String
        Public Property HighWICPlusSNAPToTotalSalesRatioWeight As Decimal?
        Public Property HighWICToSNAPRatioActive As Boolean
        ''' <summary>
        ''' Indicator 16 (index 15): with CodeFormat "{0}" this becomes "16".
        ''' </summary>
        Public Property HighWICToSNAPRatioCode As String
        Public Property HighWICToSNAPRatioOrder As Integer
        Public Property HighWICToSNAPRatioThreshold As Integer?
        Public Property HighWICToSNAPRatioToolTip As String
        Public Property HighWICToSNAPRatioWeight As Decimal?
        Public Property HighWICToTotalSalesRatioActive As Boolean
        ''' <summary>
        ''' Indicator 15 (index 14): with CodeFormat "{0}" this becomes "15".
        ''' </summary>
        Public Property HighWICToTotalSalesRatioCode As String
        Public Property HighWICToTotalSalesRatioOrder As Integer
        Public Property HighWICToTotalSalesRatioThreshold As Integer?
        Public Property HighWICToTotalSalesRatioToolTip As String
        Public Property HighWICToTotalSalesRatioWeight As Decimal?
        ''' <summary>
        ''' Indicator 12 (index 11). Code and ToolTip are spelled "Inappropiate", as in the array,
        ''' while the members below are spelled "Inappropriate". Only the Code spelling must follow
        ''' the array; with CodeFormat "{0}" it becomes "12".
        ''' </summary>
        Public Property InappropiateVolumeChangeCode As String
        Public Property InappropiateVolumeChangeToolTip As String
        Public Property InappropriateVolumeChangeActive As Boolean
        Public Property InappropriateVolumeChangeOrder As Integer
        Public Property InappropriateVolumeChangeThreshold As Integer?
        Public Property InappropriateVolumeChangeWeight As Decimal?
        Public Property LowVarianceComparedToMaxPriceActive As Boolean
        Public Property LowVarianceComparedToMaxPriceOrder As Integer
        Public Property LowVarianceComparedToMaxPriceThreshold As Integer?
        Public Property LowVarianceComparedToMaxPriceWeight As Decimal?
        ''' <summary>
        ''' Indicator 2 (index 1): with CodeFormat "{0}" this becomes "2". The
        ''' Active/Order/Threshold/Weight above say "MaxPrice" and are not looked up by name.
        ''' </summary>
        Public Property LowVarianceComparedToMaximumCode As String
        Public Property LowVarianceComparedToMaximumToolTip As String
        Public Property LowVarianceInPriceActive As Boolean
        ''' <summary>
        ''' Indicator 1 (index 0), the first code numbered: with CodeFormat "{0}" this becomes "1".
        ''' </summary>
        Public Property LowVarianceInPriceCode As String
        Public Property LowVarianceInPriceOrder As Integer
        Public Property LowVarianceInPriceThreshold As Integer?
        Public Property LowVarianceInPriceToolTip As String
        Public Property LowVarianceInPriceWeight As Decimal?
        Public Property LowVolumeOfWICBusinessActive As Boolean
        ''' <summary>
        ''' Indicator 10 (index 9): with CodeFormat "{0}" this becomes "10".
        ''' </summary>
        Public Property LowVolumeOfWICBusinessCode As String
        Public Property LowVolumeOfWICBusinessOrder As Integer
        Public Property LowVolumeOfWICBusinessThreshold As Integer?
        Public Property LowVolumeOfWICBusinessToolTip As String
        Public Property LowVolumeOfWICBusinessWeight As Decimal?
        ''' <summary>
        ''' This is not one of the RiskIndicators entries, so GetRiskSettings leaves it exactly as
        ''' the data service loaded it.
        ''' </summary>
        Public Property MinimumPercentOfAudits As Decimal?
        Public Property MissedTrainingActive As Boolean
        ''' <summary>
        ''' Indicator 34 (index 33): with CodeFormat "{0}" this becomes "34".
        ''' </summary>
        Public Property MissedTrainingCode As String
        Public Property MissedTrainingName As String
        Public Property MissedTrainingOrder As Integer
        Public Property MissedTrainingThreshold As Decimal?
        Public Property MissedTrainingToolTip As String
        Public Property MissedTrainingWeight As Decimal?
        Public Property MonitorVisitIssuesActive As Boolean
        Public Property MonitorVisitIssuesOrder As Integer
        Public Property MonitorVisitIssuesThreshold As Decimal?
        Public Property MonitorVisitIssuesWeight As Decimal?
        ''' <summary>
        ''' Indicator 32 (index 31). Code, Name and ToolTip say "Monitoring" while the
        ''' Active/Order/Threshold/Weight above say "Monitor"; only the Code spelling matters to the
        ''' lookup.
        ''' </summary>
        Public Property MonitoringVisitIssuesCode As String
        Public Property MonitoringVisitIssuesName As String
        Public Property MonitoringVisitIssuesToolTip As String
        Public Property MultipleParticipantComplaintsActive As Boolean
        ''' <summary>
        ''' Indicator 18 (index 17): with CodeFormat "{0}" this becomes "18".
        ''' </summary>
        Public Property MultipleParticipantComplaintsCode As String
        Public Property MultipleParticipantComplaintsOrder As Integer
        Public Property MultipleParticipantComplaintsThreshold As Decimal?
        Public Property MultipleParticipantComplaintsToolTip As String
        Public Property MultipleParticipantComplaintsWeight As Decimal?
        Public Property NewVendorActive As Boolean
        ''' <summary>
        ''' Indicator 30 (index 29): with CodeFormat "{0}" this becomes "30".
        ''' </summary>
        Public Property NewVendorCode As String
        Public Property NewVendorName As String
        Public Property NewVendorOrder As Integer
        Public Property NewVendorThreshold As Decimal?
        Public Property NewVendorToolTip As String
        Public Property NewVendorWeight As Decimal?
        Public Property OccurencesWithInsufficientInventoryActive As Boolean
        ''' <summary>
        ''' Indicator 29 (index 28): with CodeFormat "{0}" this becomes "29". The spelling
        ''' "Occurences" matches the array entry and must stay that way.
        ''' </summary>
        Public Property OccurencesWithInsufficientInventoryCode As String
        Public Property OccurencesWithInsufficientInventoryName As String
        Public Property OccurencesWithInsufficientInventoryOrder As Integer
        Public Property OccurencesWithInsufficientInventoryThreshold As Decimal?
        Public Property OccurencesWithInsufficientInventoryToolTip As String
        Public Property OccurencesWithInsufficientInventoryWeight As Decimal?
        Public Property OwnershipsWithKnownViolatorsActive As Boolean
        ''' <summary>
        ''' Indicator 28 (index 27): with CodeFormat "{0}" this becomes "28".
        ''' </summary>
        Public Property OwnershipsWithKnownViolatorsCode As String
        Public Property OwnershipsWithKnownViolatorsOrder As Integer
        Public Property OwnershipsWithKnownViolatorsThreshold As Decimal?
        Public Property OwnershipsWithKnownViolatorsToolTip As String
        Public Property OwnershipsWithKnownViolatorsWeight As Decimal?
        ''' <summary>
        ''' Indicator 31 (index 30): with CodeFormat "{0}" this becomes "31". Its Active and
        ''' Threshold are declared at the top of the class, apart from the rest of its group.
        ''' </summary>
        Public Property RandomlySelectedCode As String
        Public Property RandomlySelectedName As String
        Public Property RandomlySelectedOrder As Integer
        Public Property RandomlySelectedToolTip As String
        Public Property RandomlySelectedWeight As Decimal?
        Public Property RecordedInvestigationsActive As Boolean
        ''' <summary>
        ''' Indicator 26 (index 25): with CodeFormat "{0}" this becomes "26".
        ''' </summary>
        Public Property RecordedInvestigationsCode As String
        Public Property RecordedInvestigationsOrder As Integer
        Public Property RecordedInvestigationsThreshold As Decimal?
        Public Property RecordedInvestigationsToolTip As String
        Public Property RecordedInvestigationsWeight As Decimal?
        Public Property RedeemedPriceHigherThanListPriceActive As Boolean
        ''' <summary>
        ''' Indicator 7 (index 6): with CodeFormat "{0}" this becomes "7".
        ''' </summary>
        Public Property RedeemedPriceHigherThanListPriceCode As String
        Public Property RedeemedPriceHigherThanListPriceOrder As Integer
        Public Property RedeemedPriceHigherThanListPriceThreshold As Integer?
        Public Property RedeemedPriceHigherThanListPriceToolTip As String
        Public Property RedeemedPriceHigherThanListPriceWeight As Decimal?
        ''' <summary>
        ''' Indicator 35 (index 34), the last entry: with CodeFormat "{0}" this becomes "35". It has
        ''' no Active or Weight property. The Order and Threshold beside it are named TotalRisk and
        ''' TotalRiskScore, so any code that builds names from the entry, as GetRiskSettings does,
        ''' finds only the Code, Name and ToolTip.
        ''' </summary>
        Public Property TotalHighRiskAssessmentCode As String
        Public Property TotalHighRiskAssessmentName As String
        Public Property TotalHighRiskAssessmentToolTip As String
        Public Property TotalRiskOrder As Integer
        ''' <summary>
        ''' This is Nothing when no total threshold is stored, so readers must handle the empty case
        ''' before comparing a score with it.
        ''' </summary>
        Public Property TotalRiskScoreThreshold As Decimal?
        Public Property TotalSalesOutsideServiceAreaActive As Boolean
        ''' <summary>
        ''' Indicator 20 (index 19): with CodeFormat "{0}" this becomes "20".
        ''' </summary>
        Public Property TotalSalesOutsideServiceAreaCode As String
        Public Property TotalSalesOutsideServiceAreaOrder As Integer
        Public Property TotalSalesOutsideServiceAreaThreshold As Decimal?
        Public Property TotalSalesOutsideServiceAreaToolTip As String
        Public Property TotalSalesOutsideServiceAreaWeight As Decimal?
        Public Property VendorWithSanctionsActive As Boolean
        ''' <summary>
        ''' Indicator 25 (index 24): with CodeFormat "{0}" this becomes "25".
        ''' </summary>
        Public Property VendorWithSanctionsCode As String
        Public Property VendorWithSanctionsOrder As Integer
        Public Property VendorWithSanctionsThreshold As Decimal?
        Public Property VendorWithSanctionsToolTip As String
        Public Property VendorWithSanctionsWeight As Decimal?
        Public Property VolumeOfWICBusinessActive As Boolean
        ''' <summary>
        ''' Indicator 11 (index 10): with CodeFormat "{0}" this becomes "11". It is the last Code
        ''' property declared, but its number comes from its place in RiskIndicators, not from its
        ''' place here.
        ''' </summary>
        Public Property VolumeOfWICBusinessCode As String
        Public Property VolumeOfWICBusinessOrder As Integer
        Public Property VolumeOfWICBusinessThreshold As Integer?
        Public Property VolumeOfWICBusinessToolTip As String
        Public Property VolumeOfWICBusinessWeight As Decimal?

        ''' <summary>The risk indicators, in the order their codes are numbered.</summary>
        Friend Shared ReadOnly RiskIndicators As String() = {
            "LowVarianceInPrice", "LowVarianceComparedToMaximum", "HighPercentAtSamePrice", "HighVarianceInFormulaPrice",
            "HighAveragePriceInPeerGroup", "HighAveragePriceComparedToMAR", "RedeemedPriceHigherThanListPrice",
            "HighPercentOfHighPricedchecks", "HighVolumeOfWICBusiness", "LowVolumeOfWICBusiness", "VolumeOfWICBusiness",
            "InappropiateVolumeChange", "HighIncreaseInVolumeOverTime", "HighPercentOfGeographicAreaWICBusiness",
            "HighWICToTotalSalesRatio", "HighWICToSNAPRatio", "HighWICPlusSNAPToTotalSalesRatio",
            "MultipleParticipantComplaints", "CountOfSalesOutsideServiceArea", "TotalSalesOutsideServiceArea",
            "HighHealthRiskRedemption", "ConsecutiveCheckNumbers", "HighPercentOfManualFoodInstruments",
            "ExcessiveNumberOfCheckErrors", "VendorWithSanctions", "RecordedInvestigations", "AssociationsWithKnownViolators",
            "OwnershipsWithKnownViolators", "OccurencesWithInsufficientInventory", "NewVendor", "RandomlySelected",
            "MonitoringVisitIssues", "HighShelfPricesInPeerGroup", "MissedTraining", "TotalHighRiskAssessment"}

        ''' <summary>Saves the settings (a new record when ID is 0) and keeps the ID given.</summary>
        Public Sub Save()
            ' Writing the returned ID back into this object means a later Save on the same
            ' instance no longer passes ID 0. The Code values set by GetRiskSettings are still on
            ' the object at that point and are passed to the data service with everything else.
            ID = DataServicesFactory.GetVendorDataService().SaveVendorRiskAnalysisSetting(Me)
        End Sub
    End Class
End Namespace
