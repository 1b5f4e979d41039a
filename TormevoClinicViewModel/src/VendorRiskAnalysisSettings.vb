Imports Tormevo.Model
Imports Tormevo.ViewModel.Common
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' View model behind the vendor risk analysis settings screen. Each indicator has three values:
''' an Active flag, a Threshold and a Weight. Edits stay in this instance's own fields. The
''' VendorRiskAnalysisSetting model is written only by CopyValues, which runs from a successful
''' save.
''' </summary>
Public Class VendorRiskAnalysisSettings
    Inherits ViewModelBase


#Region "Properties"

#Region "Popup"
    ''' <summary>
    ''' Backing field for ShowPopup. It starts False, and nothing in this class ever sets it to
    ''' True, so opening the popup is up to whatever assigns or binds ShowPopup from outside. Each
    ''' close path here goes through the property rather than this field, so the host is notified
    ''' every time. Those paths are a successful save, a cancel that needs no prompt, and the No
    ''' answer to the prompt.
    ''' </summary>
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' The host binds to this to open and close the settings popup. Save and Cancel close the
    ''' screen by setting it to False, so the change notification has to be raised here.
    ''' </summary>
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            ' Raised on every assignment, even when the value does not change, so writing False to
            ' a popup that is already closed still sends a notification.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
#End Region

#Region "Visible Variables"
    ''' <summary>
    ''' Each indicator's Active flag starts False. Its threshold and weight start as Nothing,
    ''' which the screen shows as blank. A blank value stays Nothing and is saved that way
    ''' unless ValidateCheck requires it.
    ''' </summary>
    Private m_LowVarianceInPriceActive As Boolean = False
    ''' <summary>
    ''' Some thresholds are Integer and others Decimal. A fractional entry in an Integer field
    ''' does not convert through the binding, so the bound value keeps its previous number.
    ''' </summary>
    Private m_LowVarianceInPriceThreshold As System.Nullable(Of Integer)
    ''' <summary>
    ''' Weights are Decimal for every indicator, even where the threshold is Integer. A weight of
    ''' 1.5 is therefore kept as entered, while the same entry in this indicator's threshold would
    ''' not convert.
    ''' </summary>
    Private m_LowVarianceInPriceWeight As System.Nullable(Of Decimal)
    ''' <summary>
    ''' From here on the fields repeat one pattern: three per indicator, in the order Active,
    ''' Threshold, Weight. SetValues, CopyValues and ValidateCheck each name all three fields of
    ''' every indicator by hand. Adding or removing an indicator therefore means changing this list,
    ''' its three properties, and the matching lines in each of those three methods. A group left
    ''' out of CopyValues would load and validate but never reach the model.
    ''' </summary>
    Private m_LowVarianceComparedToMaxPriceActive As Boolean = False
    Private m_LowVarianceComparedToMaxPriceThreshold As System.Nullable(Of Integer)
    Private m_LowVarianceComparedToMaxPriceWeight As System.Nullable(Of Decimal)
    Private m_HighPercentAtSamePriceActive As Boolean = False
    Private m_HighPercentAtSamePriceThreshold As System.Nullable(Of Integer)
    Private m_HighPercentAtSamePriceWeight As System.Nullable(Of Decimal)
    Private m_HighVarianceInFormulaPriceActive As Boolean = False
    Private m_HighVarianceInFormulaPriceThreshold As System.Nullable(Of Integer)
    Private m_HighVarianceInFormulaPriceWeight As System.Nullable(Of Decimal)
    Private m_HighAverageinPeerGroupActive As Boolean = False
    Private m_HighAverageinPeerGroupThreshold As System.Nullable(Of Integer)
    Private m_HighAverageinPeerGroupWeight As System.Nullable(Of Decimal)
    Private m_HighAverageComparedToMARActive As Boolean = False
    ''' <summary>
    ''' This threshold is Decimal, unlike the Integer thresholds above it, so fractional entries
    ''' are kept.
    ''' </summary>
    Private m_HighAverageComparedToMARThreshold As System.Nullable(Of Decimal)
    Private m_HighAverageComparedToMARWeight As System.Nullable(Of Decimal)
    Private m_RedeemedPriceHigherThanListPriceActive As Boolean = False
    Private m_RedeemedPriceHigherThanListPriceThreshold As System.Nullable(Of Integer)
    Private m_RedeemedPriceHigherThanListPriceWeight As System.Nullable(Of Decimal)
    Private m_HighPercentOfHighPricedChecksActive As Boolean = False
    Private m_HighPercentOfHighPricedChecksThreshold As System.Nullable(Of Integer)
    Private m_HighPercentOfHighPricedChecksWeight As System.Nullable(Of Decimal)
    Private m_HighVolumeOfWICBusinessActive As Boolean = False
    Private m_HighVolumeOfWICBusinessThreshold As System.Nullable(Of Integer)
    Private m_HighVolumeOfWICBusinessWeight As System.Nullable(Of Decimal)
    Private m_LowVolumeOfWICBusinessActive As Boolean = False
    Private m_LowVolumeOfWICBusinessThreshold As System.Nullable(Of Integer)
    Private m_LowVolumeOfWICBusinessWeight As System.Nullable(Of Decimal)
    Private m_VolumeOfWICBusinessActive As Boolean = False
    Private m_VolumeOfWICBusinessThreshold As System.Nullable(Of Integer)
    Private m_VolumeOfWICBusinessWeight As System.Nullable(Of Decimal)
    Private m_InappropriateVolumeChangeActive As Boolean = False
    Private m_InappropriateVolumeChangeThreshold As System.Nullable(Of Integer)
    Private m_InappropriateVolumeChangeWeight As System.Nullable(Of Decimal)
    Private m_HighIncreaseInVolumeOverTimeActive As Boolean = False
    Private m_HighIncreaseInVolumeOverTimeThreshold As System.Nullable(Of Integer)
    Private m_HighIncreaseInVolumeOverTimeWeight As System.Nullable(Of Decimal)
    Private m_HighPercentOfGeographicAreasWICBusinessActive As Boolean = False
    Private m_HighPercentOfGeographicAreasWICBusinessThreshold As System.Nullable(Of Integer)
    Private m_HighPercentOfGeographicAreasWICBusinessWeight As System.Nullable(Of Decimal)
    Private m_HighWICToTotalSalesRatioActive As Boolean = False
    Private m_HighWICToTotalSalesRatioThreshold As System.Nullable(Of Integer)
    Private m_HighWICToTotalSalesRatioWeight As System.Nullable(Of Decimal)
    Private m_HighWICToSNAPRatioActive As Boolean = False
    Private m_HighWICToSNAPRatioThreshold As System.Nullable(Of Integer)
    Private m_HighWICToSNAPRatioWeight As System.Nullable(Of Decimal)
    Private m_HighWICPlusSNAPToTotalSalesRatioActive As Boolean = False
    Private m_HighWICPlusSNAPToTotalSalesRatioThreshold As System.Nullable(Of Integer)
    Private m_HighWICPlusSNAPToTotalSalesRatioWeight As System.Nullable(Of Decimal)
    Private m_MultipleParticipantComplaintsActive As Boolean = False
    ''' <summary>
    ''' Every threshold from this indicator down to MissedTraining is Decimal, as are the four
    ''' indicator thresholds in the Maintain region. The Integer thresholds are the ones above this
    ''' point, apart from HighAverageComparedToMAR.
    ''' </summary>
    Private m_MultipleParticipantComplaintsThreshold As System.Nullable(Of Decimal)
    Private m_MultipleParticipantComplaintsWeight As System.Nullable(Of Decimal)
    Private m_CountOfSalesOutsideServiceAreaActive As Boolean = False
    Private m_CountOfSalesOutsideServiceAreaThreshold As System.Nullable(Of Decimal)
    Private m_CountOfSalesOutsideServiceAreaWeight As System.Nullable(Of Decimal)
    Private m_TotalSalesOutsideServiceAreaActive As Boolean = False
    Private m_TotalSalesOutsideServiceAreaThreshold As System.Nullable(Of Decimal)
    Private m_TotalSalesOutsideServiceAreaWeight As System.Nullable(Of Decimal)
    Private m_HighHealthRiskRedemptionActive As Boolean = False
    Private m_HighHealthRiskRedemptionThreshold As System.Nullable(Of Decimal)
    Private m_HighHealthRiskRedemptionWeight As System.Nullable(Of Decimal)
    Private m_ConsecutiveCheckNumbersActive As Boolean = False
    Private m_ConsecutiveCheckNumbersThreshold As System.Nullable(Of Decimal)
    Private m_ConsecutiveCheckNumbersWeight As System.Nullable(Of Decimal)
    Private m_ExcessiveNumberOfCheckErrosActive As Boolean = False
    Private m_ExcessiveNumberOfCheckErrosThreshold As System.Nullable(Of Decimal)
    Private m_ExcessiveNumberOfCheckErrosWeight As System.Nullable(Of Decimal)
    Private m_RecordedInvestigationsActive As Boolean = False
    Private m_RecordedInvestigationsThreshold As System.Nullable(Of Decimal)
    Private m_RecordedInvestigationsWeight As System.Nullable(Of Decimal)
    Private m_NewVendorActive As Boolean = False
    Private m_NewVendorThreshold As System.Nullable(Of Decimal)
    Private m_NewVendorWeight As System.Nullable(Of Decimal)
    Private m_MonitorVisitIssuesActive As Boolean = False
    Private m_MonitorVisitIssuesThreshold As System.Nullable(Of Decimal)
    Private m_MonitorVisitIssuesWeight As System.Nullable(Of Decimal)
    Private m_VendorWithSanctionsActive As Boolean = False
    Private m_VendorWithSanctionsThreshold As System.Nullable(Of Decimal)
    Private m_VendorWithSanctionsWeight As System.Nullable(Of Decimal)
    Private m_HighShelfPricesInPeerGroupActive As Boolean = False
    Private m_HighShelfPricesInPeerGroupThreshold As System.Nullable(Of Decimal)
    Private m_HighShelfPricesInPeerGroupWeight As System.Nullable(Of Decimal)
    Private m_MissedTrainingActive As Boolean = False
    Private m_MissedTrainingThreshold As System.Nullable(Of Decimal)
    Private m_MissedTrainingWeight As System.Nullable(Of Decimal)
    ''' <summary>
    ''' Has no Active flag and no weight of its own. It always holds the same value as
    ''' m_RandomlySelectedWeight, because the setters of TotalRiskScoreThreshold and
    ''' RandomlySelectedWeight each write both fields. Any new code that writes one of these two
    ''' fields directly must write the other as well, or CopyValues would save two different
    ''' numbers.
    ''' </summary>
    Private m_TotalRiskScoreThreshold As System.Nullable(Of Decimal)
    ''' <summary>
    ''' A single value with no Active flag or weight. ValidateCheck never checks it, so a blank
    ''' entry is not reported. The label "Minimum Percent of Audits" in ValidateCheck belongs to the
    ''' RandomlySelected errors, not to this field.
    ''' </summary>
    Private m_MinimumPercentOfAudits As System.Nullable(Of Decimal)
    ''' <summary>
    ''' The model that SetValues reads from and CopyValues writes into. It is Nothing when the
    ''' constructor was given Nothing, and stays so until the first save, when CopyValues creates
    ''' one. ValidateCheck also reads the indicator display names from it, through SettingsModel, to
    ''' build its messages.
    ''' </summary>
    Private m_SettingsModel As VendorRiskAnalysisSetting

    ''' <summary>
    ''' Of all the Active setters, this is the only one that also notifies its threshold and weight.
    ''' The Active setters below raise a notification for the flag alone, so a binding on their
    ''' threshold or weight is not refreshed when the flag changes.
    ''' </summary>
    Public Property LowVarianceInPriceActive As Boolean
        Get
            Return m_LowVarianceInPriceActive
        End Get
        Set
            m_LowVarianceInPriceActive = Value
            PageIsDirty = True
            ' The threshold and weight are notified along with the flag, so bindings on those
            ' two fields refresh whenever the indicator is switched on or off.
            RaisePropertyChanged("LowVarianceInPriceActive", "LowVarianceInPriceThreshold", "LowVarianceInPriceWeight")
        End Set
    End Property

    ''' <summary>
    ''' This setter and LowVarianceInPriceWeight's are the only per-indicator Threshold and Weight
    ''' setters that raise a change notification. All the others below only mark the page dirty. A
    ''' value assigned to them from code, as SetValues does, is therefore not announced to the
    ''' screen by the setter itself.
    ''' </summary>
    Public Property LowVarianceInPriceThreshold As System.Nullable(Of Integer)
        Get
            Return m_LowVarianceInPriceThreshold
        End Get
        Set
            m_LowVarianceInPriceThreshold = Value
            PageIsDirty = True
            RaisePropertyChanged("LowVarianceInPriceThreshold")
        End Set
    End Property

    ''' <summary>
    ''' ValidateCheck requires this weight only while LowVarianceInPriceActive is True. With the
    ''' flag False, a blank weight raises no error and is copied to the model as Nothing.
    ''' </summary>
    Public Property LowVarianceInPriceWeight As System.Nullable(Of Decimal)
        Get
            Return m_LowVarianceInPriceWeight
        End Get
        Set
            m_LowVarianceInPriceWeight = Value
            PageIsDirty = True
            RaisePropertyChanged("LowVarianceInPriceWeight")
        End Set
    End Property

    ''' <summary>
    ''' Loaded from and saved to the model member of the same name. In ValidateCheck, however, its
    ''' messages take their label from SettingsModel.LowVarianceComparedToMaximumName, so a search
    ''' for this property's name alone will not find that label.
    ''' </summary>
    Public Property LowVarianceComparedToMaxPriceActive As Boolean
        Get
            Return m_LowVarianceComparedToMaxPriceActive
        End Get
        Set
            m_LowVarianceComparedToMaxPriceActive = Value
            PageIsDirty = True
            RaisePropertyChanged("LowVarianceComparedToMaxPriceActive")
        End Set
    End Property

    ''' <summary>
    ''' Integer threshold. Assigning Nothing still marks the page dirty. If
    ''' LowVarianceComparedToMaxPriceActive is True, that blank becomes a "threshold required" error
    ''' on the next save.
    ''' </summary>
    Public Property LowVarianceComparedToMaxPriceThreshold As System.Nullable(Of Integer)
        Get
            Return m_LowVarianceComparedToMaxPriceThreshold
        End Get
        Set
            m_LowVarianceComparedToMaxPriceThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' With the flag True and both this weight and the threshold blank, ValidateCheck adds two
    ''' separate errors for this one indicator. One uses RiskSettingThresholdRequired and the other
    ''' RiskSettingWeightRequired.
    ''' </summary>
    Public Property LowVarianceComparedToMaxPriceWeight As System.Nullable(Of Decimal)
        Get
            Return m_LowVarianceComparedToMaxPriceWeight
        End Get
        Set
            m_LowVarianceComparedToMaxPriceWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Every indicator from here on has the same shape: the Active setter notifies only its own
    ''' name, and the Threshold and Weight setters only assign and mark the page dirty. The
    ''' indicators differ in name and in threshold type, Integer or Decimal.
    ''' </summary>
    Public Property HighPercentAtSamePriceActive As Boolean
        Get
            Return m_HighPercentAtSamePriceActive
        End Get
        Set
            m_HighPercentAtSamePriceActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighPercentAtSamePriceActive")
        End Set
    End Property

    Public Property HighPercentAtSamePriceThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighPercentAtSamePriceThreshold
        End Get
        Set
            m_HighPercentAtSamePriceThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighPercentAtSamePriceWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighPercentAtSamePriceWeight
        End Get
        Set
            m_HighPercentAtSamePriceWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Switching the flag off does not clear the threshold or weight. CopyValues saves whatever
    ''' they hold beside the False flag, and switching the flag back on brings the same numbers back
    ''' into validation.
    ''' </summary>
    Public Property HighVarianceInFormulaPriceActive As Boolean
        Get
            Return m_HighVarianceInFormulaPriceActive
        End Get
        Set
            m_HighVarianceInFormulaPriceActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighVarianceInFormulaPriceActive")
        End Set
    End Property

    Public Property HighVarianceInFormulaPriceThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighVarianceInFormulaPriceThreshold
        End Get
        Set
            m_HighVarianceInFormulaPriceThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighVarianceInFormulaPriceWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighVarianceInFormulaPriceWeight
        End Get
        Set
            m_HighVarianceInFormulaPriceWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighAverageinPeerGroupActive As Boolean
        Get
            Return m_HighAverageinPeerGroupActive
        End Get
        Set
            m_HighAverageinPeerGroupActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighAverageinPeerGroupActive")
        End Set
    End Property

    Public Property HighAverageinPeerGroupThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighAverageinPeerGroupThreshold
        End Get
        Set
            m_HighAverageinPeerGroupThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighAverageinPeerGroupWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighAverageinPeerGroupWeight
        End Get
        Set
            m_HighAverageinPeerGroupWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Among the first seventeen indicators, this one alone has a Decimal threshold. Its flag and
    ''' weight behave like the rest.
    ''' </summary>
    Public Property HighAverageComparedToMARActive As Boolean
        Get
            Return m_HighAverageComparedToMARActive
        End Get
        Set
            m_HighAverageComparedToMARActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighAverageComparedToMARActive")
        End Set
    End Property

    Public Property HighAverageComparedToMARThreshold As System.Nullable(Of Decimal)
        Get
            Return m_HighAverageComparedToMARThreshold
        End Get
        Set
            m_HighAverageComparedToMARThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighAverageComparedToMARWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighAverageComparedToMARWeight
        End Get
        Set
            m_HighAverageComparedToMARWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property RedeemedPriceHigherThanListPriceActive As Boolean
        Get
            Return m_RedeemedPriceHigherThanListPriceActive
        End Get
        Set
            m_RedeemedPriceHigherThanListPriceActive = Value
            PageIsDirty = True
            RaisePropertyChanged("RedeemedPriceHigherThanListPriceActive")
        End Set
    End Property

    Public Property RedeemedPriceHigherThanListPriceThreshold As System.Nullable(Of Integer)
        Get
            Return m_RedeemedPriceHigherThanListPriceThreshold
        End Get
        Set
            m_RedeemedPriceHigherThanListPriceThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property RedeemedPriceHigherThanListPriceWeight As System.Nullable(Of Decimal)
        Get
            Return m_RedeemedPriceHigherThanListPriceWeight
        End Get
        Set
            m_RedeemedPriceHigherThanListPriceWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighPercentOfHighPricedChecksActive As Boolean
        Get
            Return m_HighPercentOfHighPricedChecksActive
        End Get
        Set
            m_HighPercentOfHighPricedChecksActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighPercentOfHighPricedChecksActive")
        End Set
    End Property

    Public Property HighPercentOfHighPricedChecksThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighPercentOfHighPricedChecksThreshold
        End Get
        Set
            m_HighPercentOfHighPricedChecksThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighPercentOfHighPricedChecksWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighPercentOfHighPricedChecksWeight
        End Get
        Set
            m_HighPercentOfHighPricedChecksWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' This indicator and the low-volume and plain volume indicators below are independent. Nothing
    ''' in this class stops two or all three from being active at once, and ValidateCheck checks
    ''' each one separately.
    ''' </summary>
    Public Property HighVolumeOfWICBusinessActive As Boolean
        Get
            Return m_HighVolumeOfWICBusinessActive
        End Get
        Set
            m_HighVolumeOfWICBusinessActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighVolumeOfWICBusinessActive")
        End Set
    End Property

    Public Property HighVolumeOfWICBusinessThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighVolumeOfWICBusinessThreshold
        End Get
        Set
            m_HighVolumeOfWICBusinessThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighVolumeOfWICBusinessWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighVolumeOfWICBusinessWeight
        End Get
        Set
            m_HighVolumeOfWICBusinessWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property LowVolumeOfWICBusinessActive As Boolean
        Get
            Return m_LowVolumeOfWICBusinessActive
        End Get
        Set
            m_LowVolumeOfWICBusinessActive = Value
            PageIsDirty = True
            RaisePropertyChanged("LowVolumeOfWICBusinessActive")
        End Set
    End Property

    Public Property LowVolumeOfWICBusinessThreshold As System.Nullable(Of Integer)
        Get
            Return m_LowVolumeOfWICBusinessThreshold
        End Get
        Set
            m_LowVolumeOfWICBusinessThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property LowVolumeOfWICBusinessWeight As System.Nullable(Of Decimal)
        Get
            Return m_LowVolumeOfWICBusinessWeight
        End Get
        Set
            m_LowVolumeOfWICBusinessWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property VolumeOfWICBusinessActive As Boolean
        Get
            Return m_VolumeOfWICBusinessActive
        End Get
        Set
            m_VolumeOfWICBusinessActive = Value
            PageIsDirty = True
            RaisePropertyChanged("VolumeOfWICBusinessActive")
        End Set
    End Property

    Public Property VolumeOfWICBusinessThreshold As System.Nullable(Of Integer)
        Get
            Return m_VolumeOfWICBusinessThreshold
        End Get
        Set
            m_VolumeOfWICBusinessThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property VolumeOfWICBusinessWeight As System.Nullable(Of Decimal)
        Get
            Return m_VolumeOfWICBusinessWeight
        End Get
        Set
            m_VolumeOfWICBusinessWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property InappropriateVolumeChangeActive As Boolean
        Get
            Return m_InappropriateVolumeChangeActive
        End Get
        Set
            m_InappropriateVolumeChangeActive = Value
            PageIsDirty = True
            RaisePropertyChanged("InappropriateVolumeChangeActive")
        End Set
    End Property

    Public Property InappropriateVolumeChangeThreshold As System.Nullable(Of Integer)
        Get
            Return m_InappropriateVolumeChangeThreshold
        End Get
        Set
            m_InappropriateVolumeChangeThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property InappropriateVolumeChangeWeight As System.Nullable(Of Decimal)
        Get
            Return m_InappropriateVolumeChangeWeight
        End Get
        Set
            m_InappropriateVolumeChangeWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighIncreaseInVolumeOverTimeActive As Boolean
        Get
            Return m_HighIncreaseInVolumeOverTimeActive
        End Get
        Set
            m_HighIncreaseInVolumeOverTimeActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighIncreaseInVolumeOverTimeActive")
        End Set
    End Property

    Public Property HighIncreaseInVolumeOverTimeThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighIncreaseInVolumeOverTimeThreshold
        End Get
        Set
            m_HighIncreaseInVolumeOverTimeThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighIncreaseInVolumeOverTimeWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighIncreaseInVolumeOverTimeWeight
        End Get
        Set
            m_HighIncreaseInVolumeOverTimeWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighPercentOfGeographicAreasWICBusinessActive As Boolean
        Get
            Return m_HighPercentOfGeographicAreasWICBusinessActive
        End Get
        Set
            m_HighPercentOfGeographicAreasWICBusinessActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighPercentOfGeographicAreasWICBusinessActive")
        End Set
    End Property

    Public Property HighPercentOfGeographicAreasWICBusinessThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighPercentOfGeographicAreasWICBusinessThreshold
        End Get
        Set
            m_HighPercentOfGeographicAreasWICBusinessThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighPercentOfGeographicAreasWICBusinessWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighPercentOfGeographicAreasWICBusinessWeight
        End Get
        Set
            m_HighPercentOfGeographicAreasWICBusinessWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' This ratio indicator and the two after it all have Integer thresholds, so only whole numbers
    ''' can be stored as their thresholds. A fractional ratio such as 0.75 does not reach the
    ''' property.
    ''' </summary>
    Public Property HighWICToTotalSalesRatioActive As Boolean
        Get
            Return m_HighWICToTotalSalesRatioActive
        End Get
        Set
            m_HighWICToTotalSalesRatioActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighWICToTotalSalesRatioActive")
        End Set
    End Property

    Public Property HighWICToTotalSalesRatioThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighWICToTotalSalesRatioThreshold
        End Get
        Set
            m_HighWICToTotalSalesRatioThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighWICToTotalSalesRatioWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighWICToTotalSalesRatioWeight
        End Get
        Set
            m_HighWICToTotalSalesRatioWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighWICToSNAPRatioActive As Boolean
        Get
            Return m_HighWICToSNAPRatioActive
        End Get
        Set
            m_HighWICToSNAPRatioActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighWICToSNAPRatioActive")
        End Set
    End Property

    Public Property HighWICToSNAPRatioThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighWICToSNAPRatioThreshold
        End Get
        Set
            m_HighWICToSNAPRatioThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighWICToSNAPRatioWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighWICToSNAPRatioWeight
        End Get
        Set
            m_HighWICToSNAPRatioWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighWICPlusSNAPToTotalSalesRatioActive As Boolean
        Get
            Return m_HighWICPlusSNAPToTotalSalesRatioActive
        End Get
        Set
            m_HighWICPlusSNAPToTotalSalesRatioActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighWICPlusSNAPToTotalSalesRatioActive")
        End Set
    End Property

    Public Property HighWICPlusSNAPToTotalSalesRatioThreshold As System.Nullable(Of Integer)
        Get
            Return m_HighWICPlusSNAPToTotalSalesRatioThreshold
        End Get
        Set
            m_HighWICPlusSNAPToTotalSalesRatioThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighWICPlusSNAPToTotalSalesRatioWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighWICPlusSNAPToTotalSalesRatioWeight
        End Get
        Set
            m_HighWICPlusSNAPToTotalSalesRatioWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property MultipleParticipantComplaintsActive As Boolean
        Get
            Return m_MultipleParticipantComplaintsActive
        End Get
        Set
            m_MultipleParticipantComplaintsActive = Value
            PageIsDirty = True
            RaisePropertyChanged("MultipleParticipantComplaintsActive")
        End Set
    End Property

    Public Property MultipleParticipantComplaintsThreshold As System.Nullable(Of Decimal)
        Get
            Return m_MultipleParticipantComplaintsThreshold
        End Get
        Set
            m_MultipleParticipantComplaintsThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property MultipleParticipantComplaintsWeight As System.Nullable(Of Decimal)
        Get
            Return m_MultipleParticipantComplaintsWeight
        End Get
        Set
            m_MultipleParticipantComplaintsWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property CountOfSalesOutsideServiceAreaActive As Boolean
        Get
            Return m_CountOfSalesOutsideServiceAreaActive
        End Get
        Set
            m_CountOfSalesOutsideServiceAreaActive = Value
            PageIsDirty = True
            RaisePropertyChanged("CountOfSalesOutsideServiceAreaActive")
        End Set
    End Property

    Public Property CountOfSalesOutsideServiceAreaThreshold As System.Nullable(Of Decimal)
        Get
            Return m_CountOfSalesOutsideServiceAreaThreshold
        End Get
        Set
            m_CountOfSalesOutsideServiceAreaThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property CountOfSalesOutsideServiceAreaWeight As System.Nullable(Of Decimal)
        Get
            Return m_CountOfSalesOutsideServiceAreaWeight
        End Get
        Set
            m_CountOfSalesOutsideServiceAreaWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property TotalSalesOutsideServiceAreaActive As Boolean
        Get
            Return m_TotalSalesOutsideServiceAreaActive
        End Get
        Set
            m_TotalSalesOutsideServiceAreaActive = Value
            PageIsDirty = True
            RaisePropertyChanged("TotalSalesOutsideServiceAreaActive")
        End Set
    End Property

    Public Property TotalSalesOutsideServiceAreaThreshold As System.Nullable(Of Decimal)
        Get
            Return m_TotalSalesOutsideServiceAreaThreshold
        End Get
        Set
            m_TotalSalesOutsideServiceAreaThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property TotalSalesOutsideServiceAreaWeight As System.Nullable(Of Decimal)
        Get
            Return m_TotalSalesOutsideServiceAreaWeight
        End Get
        Set
            m_TotalSalesOutsideServiceAreaWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighHealthRiskRedemptionActive As Boolean
        Get
            Return m_HighHealthRiskRedemptionActive
        End Get
        Set
            m_HighHealthRiskRedemptionActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighHealthRiskRedemptionActive")
        End Set
    End Property

    Public Property HighHealthRiskRedemptionThreshold As System.Nullable(Of Decimal)
        Get
            Return m_HighHealthRiskRedemptionThreshold
        End Get
        Set
            m_HighHealthRiskRedemptionThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighHealthRiskRedemptionWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighHealthRiskRedemptionWeight
        End Get
        Set
            m_HighHealthRiskRedemptionWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property ConsecutiveCheckNumbersActive As Boolean
        Get
            Return m_ConsecutiveCheckNumbersActive
        End Get
        Set
            m_ConsecutiveCheckNumbersActive = Value
            PageIsDirty = True
            RaisePropertyChanged("ConsecutiveCheckNumbersActive")
        End Set
    End Property

    Public Property ConsecutiveCheckNumbersThreshold As System.Nullable(Of Decimal)
        Get
            Return m_ConsecutiveCheckNumbersThreshold
        End Get
        Set
            m_ConsecutiveCheckNumbersThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property ConsecutiveCheckNumbersWeight As System.Nullable(Of Decimal)
        Get
            Return m_ConsecutiveCheckNumbersWeight
        End Get
        Set
            m_ConsecutiveCheckNumbersWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property ExcessiveNumberOfCheckErrosActive As Boolean
        Get
            Return m_ExcessiveNumberOfCheckErrosActive
        End Get
        Set
            m_ExcessiveNumberOfCheckErrosActive = Value
            PageIsDirty = True
            RaisePropertyChanged("ExcessiveNumberOfCheckErrosActive")
        End Set
    End Property

    Public Property ExcessiveNumberOfCheckErrosThreshold As System.Nullable(Of Decimal)
        Get
            Return m_ExcessiveNumberOfCheckErrosThreshold
        End Get
        Set
            m_ExcessiveNumberOfCheckErrosThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property ExcessiveNumberOfCheckErrosWeight As System.Nullable(Of Decimal)
        Get
            Return m_ExcessiveNumberOfCheckErrosWeight
        End Get
        Set
            m_ExcessiveNumberOfCheckErrosWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property RecordedInvestigationsActive As Boolean
        Get
            Return m_RecordedInvestigationsActive
        End Get
        Set
            m_RecordedInvestigationsActive = Value
            PageIsDirty = True
            RaisePropertyChanged("RecordedInvestigationsActive")
        End Set
    End Property

    Public Property RecordedInvestigationsThreshold As System.Nullable(Of Decimal)
        Get
            Return m_RecordedInvestigationsThreshold
        End Get
        Set
            m_RecordedInvestigationsThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property RecordedInvestigationsWeight As System.Nullable(Of Decimal)
        Get
            Return m_RecordedInvestigationsWeight
        End Get
        Set
            m_RecordedInvestigationsWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property NewVendorActive As Boolean
        Get
            Return m_NewVendorActive
        End Get
        Set
            m_NewVendorActive = Value
            PageIsDirty = True
            RaisePropertyChanged("NewVendorActive")
        End Set
    End Property

    Public Property NewVendorThreshold As System.Nullable(Of Decimal)
        Get
            Return m_NewVendorThreshold
        End Get
        Set
            m_NewVendorThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property NewVendorWeight As System.Nullable(Of Decimal)
        Get
            Return m_NewVendorWeight
        End Get
        Set
            m_NewVendorWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property MonitorVisitIssuesActive As Boolean
        Get
            Return m_MonitorVisitIssuesActive
        End Get
        Set
            m_MonitorVisitIssuesActive = Value
            PageIsDirty = True
            RaisePropertyChanged("MonitorVisitIssuesActive")
        End Set
    End Property

    Public Property MonitorVisitIssuesThreshold As System.Nullable(Of Decimal)
        Get
            Return m_MonitorVisitIssuesThreshold
        End Get
        Set
            m_MonitorVisitIssuesThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property MonitorVisitIssuesWeight As System.Nullable(Of Decimal)
        Get
            Return m_MonitorVisitIssuesWeight
        End Get
        Set
            m_MonitorVisitIssuesWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property VendorWithSanctionsActive As Boolean
        Get
            Return m_VendorWithSanctionsActive
        End Get
        Set
            m_VendorWithSanctionsActive = Value
            PageIsDirty = True
            RaisePropertyChanged("VendorWithSanctionsActive")
        End Set
    End Property

    Public Property VendorWithSanctionsThreshold As System.Nullable(Of Decimal)
        Get
            Return m_VendorWithSanctionsThreshold
        End Get
        Set
            m_VendorWithSanctionsThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property VendorWithSanctionsWeight As System.Nullable(Of Decimal)
        Get
            Return m_VendorWithSanctionsWeight
        End Get
        Set
            m_VendorWithSanctionsWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighShelfPricesInPeerGroupActive As Boolean
        Get
            Return m_HighShelfPricesInPeerGroupActive
        End Get
        Set
            m_HighShelfPricesInPeerGroupActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighShelfPricesInPeerGroupActive")
        End Set
    End Property

    Public Property HighShelfPricesInPeerGroupThreshold As System.Nullable(Of Decimal)
        Get
            Return m_HighShelfPricesInPeerGroupThreshold
        End Get
        Set
            m_HighShelfPricesInPeerGroupThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighShelfPricesInPeerGroupWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighShelfPricesInPeerGroupWeight
        End Get
        Set
            m_HighShelfPricesInPeerGroupWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property MissedTrainingActive As Boolean
        Get
            Return m_MissedTrainingActive
        End Get
        Set
            m_MissedTrainingActive = Value
            PageIsDirty = True
            RaisePropertyChanged("MissedTrainingActive")
        End Set
    End Property

    Public Property MissedTrainingThreshold As System.Nullable(Of Decimal)
        Get
            Return m_MissedTrainingThreshold
        End Get
        Set
            m_MissedTrainingThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property MissedTrainingWeight As System.Nullable(Of Decimal)
        Get
            Return m_MissedTrainingWeight
        End Get
        Set
            m_MissedTrainingWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Along with the random-selection threshold and the weight that mirrors it, this value is
    ''' required by ValidateCheck whatever the Active flags hold.
    ''' </summary>
    Public Property TotalRiskScoreThreshold As System.Nullable(Of Decimal)
        Get
            Return m_TotalRiskScoreThreshold
        End Get
        Set
            m_TotalRiskScoreThreshold = Value
            ' TotalRiskScoreThreshold and RandomlySelectedWeight always hold the same value.
            ' This writes the other backing field directly rather than going through the
            ' RandomlySelectedWeight setter, so the two setters do not call each other. For
            ' example, setting this to 40 makes RandomlySelectedWeight 40 as well, and both
            ' bindings are notified.
            m_RandomlySelectedWeight = Value
            PageIsDirty = True
            RaisePropertyChanged("TotalRiskScoreThreshold", "RandomlySelectedWeight")
        End Set
    End Property

    Public Property MinimumPercentOfAudits As System.Nullable(Of Decimal)
        Get
            Return m_MinimumPercentOfAudits
        End Get
        Set
            m_MinimumPercentOfAudits = Value
            PageIsDirty = True
        End Set
    End Property


#End Region

#Region "Maintain"

    ''' <summary>
    ''' The fields in this region carry no initializer, so they start as False or Nothing, the
    ''' same as the fields above.
    ''' </summary>
    Private m_HighPercentOfManualFoodInstrumentsActive As Boolean
    Private m_HighPercentOfManualFoodInstrumentsThreshold As System.Nullable(Of Decimal)
    Private m_HighPercentOfManualFoodInstrumentsWeight As System.Nullable(Of Decimal)
    Private m_AssociationsWithKnownViolatorsActive As Boolean
    Private m_AssociationsWithKnownViolatorsThreshold As System.Nullable(Of Decimal)
    Private m_AssociationsWithKnownViolatorsWeight As System.Nullable(Of Decimal)
    Private m_OwnershipsWithKnownViolatorsActive As Boolean
    Private m_OwnershipsWithKnownViolatorsThreshold As System.Nullable(Of Decimal)
    Private m_OwnershipsWithKnownViolatorsWeight As System.Nullable(Of Decimal)
    Private m_OccurencesWithInsufficientInventoryActive As Boolean
    Private m_OccurencesWithInsufficientInventoryThreshold As System.Nullable(Of Decimal)
    Private m_OccurencesWithInsufficientInventoryWeight As System.Nullable(Of Decimal)

    ''' <summary>
    ''' Unlike the other indicators, none of these three is set on its own. Active is derived
    ''' from the threshold in RandomlySelectedThreshold's setter. Weight is shared with
    ''' TotalRiskScoreThreshold.
    ''' </summary>
    Private m_RandomlySelectedActive As Boolean
    Private m_RandomlySelectedThreshold As System.Nullable(Of Decimal)
    Private m_RandomlySelectedWeight As System.Nullable(Of Decimal)

    ''' <summary>
    ''' The four indicators in this region behave like those in the Visible region. Each has a flag
    ''' that notifies only itself, a Decimal threshold and weight that notify nothing, and the same
    ''' pair of required checks in ValidateCheck. They differ only in where SetValues, CopyValues
    ''' and ValidateCheck place them.
    ''' </summary>
    Public Property HighPercentOfManualFoodInstrumentsActive As Boolean
        Get
            Return m_HighPercentOfManualFoodInstrumentsActive
        End Get
        Set
            m_HighPercentOfManualFoodInstrumentsActive = Value
            PageIsDirty = True
            RaisePropertyChanged("HighPercentOfManualFoodInstrumentsActive")
        End Set
    End Property

    Public Property HighPercentOfManualFoodInstrumentsThreshold As System.Nullable(Of Decimal)
        Get
            Return m_HighPercentOfManualFoodInstrumentsThreshold
        End Get
        Set
            m_HighPercentOfManualFoodInstrumentsThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property HighPercentOfManualFoodInstrumentsWeight As System.Nullable(Of Decimal)
        Get
            Return m_HighPercentOfManualFoodInstrumentsWeight
        End Get
        Set
            m_HighPercentOfManualFoodInstrumentsWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property AssociationsWithKnownViolatorsActive As Boolean
        Get
            Return m_AssociationsWithKnownViolatorsActive
        End Get
        Set
            m_AssociationsWithKnownViolatorsActive = Value
            PageIsDirty = True
            RaisePropertyChanged("AssociationsWithKnownViolatorsActive")
        End Set
    End Property

    Public Property AssociationsWithKnownViolatorsThreshold As System.Nullable(Of Decimal)
        Get
            Return m_AssociationsWithKnownViolatorsThreshold
        End Get
        Set
            m_AssociationsWithKnownViolatorsThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property AssociationsWithKnownViolatorsWeight As System.Nullable(Of Decimal)
        Get
            Return m_AssociationsWithKnownViolatorsWeight
        End Get
        Set
            m_AssociationsWithKnownViolatorsWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property OwnershipsWithKnownViolatorsActive As Boolean
        Get
            Return m_OwnershipsWithKnownViolatorsActive
        End Get
        Set
            m_OwnershipsWithKnownViolatorsActive = Value
            PageIsDirty = True
            RaisePropertyChanged("OwnershipsWithKnownViolatorsActive")
        End Set
    End Property

    Public Property OwnershipsWithKnownViolatorsThreshold As System.Nullable(Of Decimal)
        Get
            Return m_OwnershipsWithKnownViolatorsThreshold
        End Get
        Set
            m_OwnershipsWithKnownViolatorsThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property OwnershipsWithKnownViolatorsWeight As System.Nullable(Of Decimal)
        Get
            Return m_OwnershipsWithKnownViolatorsWeight
        End Get
        Set
            m_OwnershipsWithKnownViolatorsWeight = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property OccurencesWithInsufficientInventoryActive As Boolean
        Get
            Return m_OccurencesWithInsufficientInventoryActive
        End Get
        Set
            m_OccurencesWithInsufficientInventoryActive = Value
            PageIsDirty = True
            RaisePropertyChanged("OccurencesWithInsufficientInventoryActive")
        End Set
    End Property

    Public Property OccurencesWithInsufficientInventoryThreshold As System.Nullable(Of Decimal)
        Get
            Return m_OccurencesWithInsufficientInventoryThreshold
        End Get
        Set
            m_OccurencesWithInsufficientInventoryThreshold = Value
            PageIsDirty = True
        End Set
    End Property

    Public Property OccurencesWithInsufficientInventoryWeight As System.Nullable(Of Decimal)
        Get
            Return m_OccurencesWithInsufficientInventoryWeight
        End Get
        Set
            m_OccurencesWithInsufficientInventoryWeight = Value
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' ValidateCheck never reads this flag, and the random-selection checks run whatever it holds.
    ''' SetValues and CopyValues only pass it through, and the threshold setter replaces it.
    ''' </summary>
    Public Property RandomlySelectedActive As Boolean
        Get
            Return m_RandomlySelectedActive
        End Get
        Set
            m_RandomlySelectedActive = Value
            PageIsDirty = True
            ' Any value set here is overwritten by the next assignment to
            ' RandomlySelectedThreshold, which recomputes this flag from the threshold.
            RaisePropertyChanged("RandomlySelectedActive")
        End Set
    End Property

    Public Property RandomlySelectedThreshold As System.Nullable(Of Decimal)
        Get
            Return m_RandomlySelectedThreshold
        End Get
        Set
            m_RandomlySelectedThreshold = Value
            ' Active is True only for a threshold above 0 and at most 100. Examples: Nothing
            ' gives False, 0 gives False, 0.5 gives True, 100 gives True, 100.01 gives False.
            ' Assigning the backing field does not notify, so the flag is named in the
            ' notification that follows.
            m_RandomlySelectedActive = (Value.HasValue AndAlso Decimal.Zero < Value.Value AndAlso Value.Value <= 100)
            ' The notification is raised before PageIsDirty is set, the reverse of the other
            ' setters here. A handler that reads PageIsDirty while handling this notification sees
            ' the value from before this change.
            RaisePropertyChanged("RandomlySelectedActive", "RandomlySelectedThreshold")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Nothing on the weight side is derived. Unlike the threshold, assigning the weight never
    ''' changes RandomlySelectedActive.
    ''' </summary>
    Public Property RandomlySelectedWeight As System.Nullable(Of Decimal)
        Get
            Return m_RandomlySelectedWeight
        End Get
        Set
            ' This is the mirror of the TotalRiskScoreThreshold setter. Both backing fields
            ' are written directly and both names are notified, so a binding on either one
            ' sees the change.
            m_TotalRiskScoreThreshold = Value
            ' Both fields are written before the notification, so a handler for either name reads
            ' matching values. Example: assigning 25 here leaves TotalRiskScoreThreshold and
            ' RandomlySelectedWeight both at 25 when the handlers run.
            m_RandomlySelectedWeight = Value
            RaisePropertyChanged("TotalRiskScoreThreshold", "RandomlySelectedWeight")
            PageIsDirty = True
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Assigning a new model here does not reload the screen, because SetValues runs only from
    ''' the constructor. CopyValues writes into whichever model is current when Save is pressed.
    ''' </summary>
    Public Property SettingsModel As VendorRiskAnalysisSetting
        Get
            Return m_SettingsModel
        End Get
        Set(value As VendorRiskAnalysisSetting)
            ' Plain assignment, with no change notification and no effect on PageIsDirty.
            m_SettingsModel = value
        End Set
    End Property


#End Region

#Region "Constructor"
    ''' <summary>
    ''' With a model given, its values are loaded through the public setters, so the derived
    ''' rules in those setters apply to the loaded data. With Nothing, every flag stays False
    ''' and every value stays Nothing, and CopyValues creates a new model on the first save.
    ''' </summary>
    Public Sub New(_SettingsModel As VendorRiskAnalysisSetting)
        ' When a model is given, this same instance is what CopyValues later fills and what Save
        ' is called on, unless SettingsModel is reassigned in between.
        m_SettingsModel = _SettingsModel
        ' The check guards SetValues, which reads members of m_SettingsModel without checking it
        ' again.
        If Not IsNothing(m_SettingsModel) Then
            SetValues()
        End If
    End Sub
#End Region


#Region "Commands"
    ''' <summary>
    ''' Besides this command, the only other route to CopyValues and Save is the Yes answer to the
    ''' cancel prompt, which calls the same handler.
    ''' </summary>
    Public ReadOnly Property SaveSettings() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new command instance wrapping OnSaveSettings.
            Return New RelayCommand(AddressOf OnSaveSettings)
        End Get
    End Property

    ''' <summary>
    ''' Runs OnCancel, which either closes the popup at once or opens the confirmation prompt,
    ''' depending on PageIsDirty and PageIsReadOnly.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new command instance wrapping OnCancel.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Loads every screen field from m_SettingsModel. The caller must ensure m_SettingsModel is
    ''' not Nothing; the constructor checks this before calling. Each pair of Threshold and
    ''' Weight is assigned after its Active flag.
    ''' </summary>
    Private Sub SetValues()

        ' For this first indicator, the flag setter notifies the threshold and weight names while
        ' they still hold Nothing. The next two lines load them, and their own setters notify
        ' again, so a binding ends with the loaded values.
        Me.LowVarianceInPriceActive = m_SettingsModel.LowVarianceInPriceActive
        Me.LowVarianceInPriceThreshold = m_SettingsModel.LowVarianceInPriceThreshold
        Me.LowVarianceInPriceWeight = m_SettingsModel.LowVarianceInPriceWeight

        Me.LowVarianceComparedToMaxPriceActive = m_SettingsModel.LowVarianceComparedToMaxPriceActive
        ' From here on, the threshold and weight setters raise no notification. These loads are
        ' picked up when the view reads the properties, not pushed by the setters.
        Me.LowVarianceComparedToMaxPriceThreshold = m_SettingsModel.LowVarianceComparedToMaxPriceThreshold
        Me.LowVarianceComparedToMaxPriceWeight = m_SettingsModel.LowVarianceComparedToMaxPriceWeight

        Me.HighPercentAtSamePriceActive = m_SettingsModel.HighPercentAtSamePriceActive
        Me.HighPercentAtSamePriceThreshold = m_SettingsModel.HighPercentAtSamePriceThreshold
        Me.HighPercentAtSamePriceWeight = m_SettingsModel.HighPercentAtSamePriceWeight

        Me.HighVarianceInFormulaPriceActive = m_SettingsModel.HighVarianceInFormulaPriceActive
        Me.HighVarianceInFormulaPriceThreshold = m_SettingsModel.HighVarianceInFormulaPriceThreshold
        Me.HighVarianceInFormulaPriceWeight = m_SettingsModel.HighVarianceInFormulaPriceWeight

        Me.HighAverageinPeerGroupActive = m_SettingsModel.HighAverageinPeerGroupActive
        Me.HighAverageinPeerGroupThreshold = m_SettingsModel.HighAverageinPeerGroupThreshold
        Me.HighAverageinPeerGroupWeight = m_SettingsModel.HighAverageinPeerGroupWeight

        Me.HighAverageComparedToMARActive = m_SettingsModel.HighAverageComparedToMARActive
        Me.HighAverageComparedToMARThreshold = m_SettingsModel.HighAverageComparedToMARThreshold
        Me.HighAverageComparedToMARWeight = m_SettingsModel.HighAverageComparedToMARWeight

        Me.RedeemedPriceHigherThanListPriceActive = m_SettingsModel.RedeemedPriceHigherThanListPriceActive
        Me.RedeemedPriceHigherThanListPriceThreshold = m_SettingsModel.RedeemedPriceHigherThanListPriceThreshold
        Me.RedeemedPriceHigherThanListPriceWeight = m_SettingsModel.RedeemedPriceHigherThanListPriceWeight

        Me.HighPercentOfHighPricedChecksActive = m_SettingsModel.HighPercentOfHighPricedChecksActive
        Me.HighPercentOfHighPricedChecksThreshold = m_SettingsModel.HighPercentOfHighPricedChecksThreshold
        Me.HighPercentOfHighPricedChecksWeight = m_SettingsModel.HighPercentOfHighPricedChecksWeight

        Me.HighVolumeOfWICBusinessActive = m_SettingsModel.HighVolumeOfWICBusinessActive
        Me.HighVolumeOfWICBusinessThreshold = m_SettingsModel.HighVolumeOfWICBusinessThreshold
        Me.HighVolumeOfWICBusinessWeight = m_SettingsModel.HighVolumeOfWICBusinessWeight

        Me.LowVolumeOfWICBusinessActive = m_SettingsModel.LowVolumeOfWICBusinessActive
        Me.LowVolumeOfWICBusinessThreshold = m_SettingsModel.LowVolumeOfWICBusinessThreshold
        Me.LowVolumeOfWICBusinessWeight = m_SettingsModel.LowVolumeOfWICBusinessWeight

        Me.VolumeOfWICBusinessActive = m_SettingsModel.VolumeOfWICBusinessActive
        Me.VolumeOfWICBusinessThreshold = m_SettingsModel.VolumeOfWICBusinessThreshold
        Me.VolumeOfWICBusinessWeight = m_SettingsModel.VolumeOfWICBusinessWeight

        Me.InappropriateVolumeChangeActive = m_SettingsModel.InappropriateVolumeChangeActive
        Me.InappropriateVolumeChangeThreshold = m_SettingsModel.InappropriateVolumeChangeThreshold
        Me.InappropriateVolumeChangeWeight = m_SettingsModel.InappropriateVolumeChangeWeight

        Me.HighIncreaseInVolumeOverTimeActive = m_SettingsModel.HighIncreaseInVolumeOverTimeActive
        Me.HighIncreaseInVolumeOverTimeThreshold = m_SettingsModel.HighIncreaseInVolumeOverTimeThreshold
        Me.HighIncreaseInVolumeOverTimeWeight = m_SettingsModel.HighIncreaseInVolumeOverTimeWeight

        Me.HighPercentOfGeographicAreasWICBusinessActive = m_SettingsModel.HighPercentOfGeographicAreasWICBusinessActive
        Me.HighPercentOfGeographicAreasWICBusinessThreshold = m_SettingsModel.HighPercentOfGeographicAreasWICBusinessThreshold
        Me.HighPercentOfGeographicAreasWICBusinessWeight = m_SettingsModel.HighPercentOfGeographicAreasWICBusinessWeight

        Me.HighWICToTotalSalesRatioActive = m_SettingsModel.HighWICToTotalSalesRatioActive
        Me.HighWICToTotalSalesRatioThreshold = m_SettingsModel.HighWICToTotalSalesRatioThreshold
        Me.HighWICToTotalSalesRatioWeight = m_SettingsModel.HighWICToTotalSalesRatioWeight

        Me.HighWICToSNAPRatioActive = m_SettingsModel.HighWICToSNAPRatioActive
        Me.HighWICToSNAPRatioThreshold = m_SettingsModel.HighWICToSNAPRatioThreshold
        Me.HighWICToSNAPRatioWeight = m_SettingsModel.HighWICToSNAPRatioWeight

        Me.HighWICPlusSNAPToTotalSalesRatioActive = m_SettingsModel.HighWICPlusSNAPToTotalSalesRatioActive
        Me.HighWICPlusSNAPToTotalSalesRatioThreshold = m_SettingsModel.HighWICPlusSNAPToTotalSalesRatioThreshold
        Me.HighWICPlusSNAPToTotalSalesRatioWeight = m_SettingsModel.HighWICPlusSNAPToTotalSalesRatioWeight

        ' Every threshold property loaded from this block on is Decimal.
        Me.MultipleParticipantComplaintsActive = m_SettingsModel.MultipleParticipantComplaintsActive
        Me.MultipleParticipantComplaintsThreshold = m_SettingsModel.MultipleParticipantComplaintsThreshold
        Me.MultipleParticipantComplaintsWeight = m_SettingsModel.MultipleParticipantComplaintsWeight

        Me.CountOfSalesOutsideServiceAreaActive = m_SettingsModel.CountOfSalesOutsideServiceAreaActive
        Me.CountOfSalesOutsideServiceAreaThreshold = m_SettingsModel.CountOfSalesOutsideServiceAreaThreshold
        Me.CountOfSalesOutsideServiceAreaWeight = m_SettingsModel.CountOfSalesOutsideServiceAreaWeight

        Me.TotalSalesOutsideServiceAreaActive = m_SettingsModel.TotalSalesOutsideServiceAreaActive
        Me.TotalSalesOutsideServiceAreaThreshold = m_SettingsModel.TotalSalesOutsideServiceAreaThreshold
        Me.TotalSalesOutsideServiceAreaWeight = m_SettingsModel.TotalSalesOutsideServiceAreaWeight

        Me.HighHealthRiskRedemptionActive = m_SettingsModel.HighHealthRiskRedemptionActive
        Me.HighHealthRiskRedemptionThreshold = m_SettingsModel.HighHealthRiskRedemptionThreshold
        Me.HighHealthRiskRedemptionWeight = m_SettingsModel.HighHealthRiskRedemptionWeight

        Me.ConsecutiveCheckNumbersActive = m_SettingsModel.ConsecutiveCheckNumbersActive
        Me.ConsecutiveCheckNumbersThreshold = m_SettingsModel.ConsecutiveCheckNumbersThreshold
        Me.ConsecutiveCheckNumbersWeight = m_SettingsModel.ConsecutiveCheckNumbersWeight

        Me.ExcessiveNumberOfCheckErrosActive = m_SettingsModel.ExcessiveNumberOfCheckErrosActive
        Me.ExcessiveNumberOfCheckErrosThreshold = m_SettingsModel.ExcessiveNumberOfCheckErrosThreshold
        Me.ExcessiveNumberOfCheckErrosWeight = m_SettingsModel.ExcessiveNumberOfCheckErrosWeight

        Me.RecordedInvestigationsActive = m_SettingsModel.RecordedInvestigationsActive
        Me.RecordedInvestigationsThreshold = m_SettingsModel.RecordedInvestigationsThreshold
        Me.RecordedInvestigationsWeight = m_SettingsModel.RecordedInvestigationsWeight

        Me.NewVendorActive = m_SettingsModel.NewVendorActive
        Me.NewVendorThreshold = m_SettingsModel.NewVendorThreshold
        Me.NewVendorWeight = m_SettingsModel.NewVendorWeight

        Me.MonitorVisitIssuesActive = m_SettingsModel.MonitorVisitIssuesActive
        Me.MonitorVisitIssuesThreshold = m_SettingsModel.MonitorVisitIssuesThreshold
        Me.MonitorVisitIssuesWeight = m_SettingsModel.MonitorVisitIssuesWeight

        Me.VendorWithSanctionsActive = m_SettingsModel.VendorWithSanctionsActive
        Me.VendorWithSanctionsThreshold = m_SettingsModel.VendorWithSanctionsThreshold
        Me.VendorWithSanctionsWeight = m_SettingsModel.VendorWithSanctionsWeight

        Me.HighShelfPricesInPeerGroupActive = m_SettingsModel.HighShelfPricesInPeerGroupActive
        Me.HighShelfPricesInPeerGroupThreshold = m_SettingsModel.HighShelfPricesInPeerGroupThreshold
        Me.HighShelfPricesInPeerGroupWeight = m_SettingsModel.HighShelfPricesInPeerGroupWeight

        Me.MissedTrainingActive = m_SettingsModel.MissedTrainingActive
        Me.MissedTrainingThreshold = m_SettingsModel.MissedTrainingThreshold
        Me.MissedTrainingWeight = m_SettingsModel.MissedTrainingWeight

        ' The model value is converted to a plain Decimal, so after loading this property
        ' always holds a number. CopyValues later reads it with .Value.
        Me.MinimumPercentOfAudits = CType(m_SettingsModel.MinimumPercentOfAudits, [Decimal])
        ' This also sets RandomlySelectedWeight through the shared-value rule. The model's own
        ' RandomlySelectedWeight is never read, so after loading the weight always equals the
        ' model's TotalRiskScoreThreshold.
        Me.TotalRiskScoreThreshold = m_SettingsModel.TotalRiskScoreThreshold

        '---- Maintain Screen -----
        HighPercentOfManualFoodInstrumentsActive = m_SettingsModel.HighPercentOfManualFoodInstrumentsActive
        ' The Maintain indicators load after the total risk score, and that order changes nothing.
        ' None of their setters touches another property.
        HighPercentOfManualFoodInstrumentsThreshold = m_SettingsModel.HighPercentOfManualFoodInstrumentsThreshold
        HighPercentOfManualFoodInstrumentsWeight = m_SettingsModel.HighPercentOfManualFoodInstrumentsWeight

        AssociationsWithKnownViolatorsActive = m_SettingsModel.AssociationsWithKnownViolatorsActive
        AssociationsWithKnownViolatorsThreshold = m_SettingsModel.AssociationsWithKnownViolatorsThreshold
        AssociationsWithKnownViolatorsWeight = m_SettingsModel.AssociationsWithKnownViolatorsWeight

        OwnershipsWithKnownViolatorsActive = m_SettingsModel.OwnershipsWithKnownViolatorsActive
        OwnershipsWithKnownViolatorsThreshold = m_SettingsModel.OwnershipsWithKnownViolatorsThreshold
        OwnershipsWithKnownViolatorsWeight = m_SettingsModel.OwnershipsWithKnownViolatorsWeight

        OccurencesWithInsufficientInventoryActive = m_SettingsModel.OccurencesWithInsufficientInventoryActive
        OccurencesWithInsufficientInventoryThreshold = m_SettingsModel.OccurencesWithInsufficientInventoryThreshold
        OccurencesWithInsufficientInventoryWeight = m_SettingsModel.OccurencesWithInsufficientInventoryWeight

        ' The order matters. The threshold assignment below recomputes RandomlySelectedActive,
        ' so the model's stored flag is replaced by the derived one. For example, a stored
        ' flag of True with a threshold of 0 loads as False. If these two lines were swapped,
        ' the stored flag would win instead.
        RandomlySelectedActive = m_SettingsModel.RandomlySelectedActive
        ' More cases for the derived flag: a stored threshold of Nothing loads Active as False,
        ' and so does 150. ValidateCheck would then reject 150 on the next save.
        RandomlySelectedThreshold = m_SettingsModel.RandomlySelectedThreshold
    End Sub

#Region "Change Events"
    'Used to provide a way for the parent to close the control.
    Public Event SaveButtonPressed()
#End Region

    ''' <summary>
    ''' Save command handler; the command parameter is not used. Errors from an earlier attempt
    ''' are cleared first, because ValidateCheck passes only when the whole error list is empty.
    ''' The model is changed only after validation passes.
    ''' </summary>
    Private Sub OnSaveSettings(ByVal NavigateTo As Object)

        ' Example: a first save fails because one weight is blank, and the user then fills it in.
        ' Clearing here removes the old entry, so the second pass can return True.
        ClearAllValidationErrors()

        If ValidateCheck() Then
            ' Screen values must be copied into the model before Save, or the model would
            ' persist its previous values. If Save throws, the remaining steps do not run: the
            ' page stays dirty and the popup stays open.
            CopyValues()
            ' Save is called on m_SettingsModel, which CopyValues has just ensured exists. For a
            ' screen built without a model, this is the new instance CopyValues created.
            m_SettingsModel.Save()
            ' Posted only when Save returned without throwing, and before the popup is told to
            ' close.
            PostStatusMessage(StringTable.Vendor.InformationalMessages.SaveRiskAnalysisSettingsSuccess, StatusMessageTypeEnum.Informational)
            ' The dirty flag is reset only after a successful save, so a later Cancel closes
            ' the screen without asking.
            PageIsDirty = False
            ShowPopup = False
            ' Raised only after a successful save and after the popup has been told to close.
            ' A failed validation never raises it.
            RaiseEvent SaveButtonPressed()
        Else
            ' The entered values stay on screen unsaved, and PageIsDirty is left unchanged, so
            ' a later Cancel still asks for confirmation.
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
    ''' <summary>
    ''' Command handler for BPCancelCommand; the parameter is ignored. The outcome depends on two
    ''' flags. Every setter here sets PageIsDirty to True, and only a successful save or a No answer
    ''' resets it. PageIsReadOnly is never set by this class.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        ' The confirmation appears only for a dirty page that is editable. On a read-only
        ' page, or with no changes, the screen closes straight away.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ' YesNoCancel offers three answers, and each is handled in CancelConfirmation, passed
            ' here as the callback. OnCancel does nothing after this call, and the popup is not
            ' closed here.
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            ' Reached for a clean page, and also for a read-only page even when PageIsDirty is
            ' True. In both cases the popup closes without a prompt.
            ShowPopup = False
        End If

    End Sub

    ''' <summary>
    ''' Handles the answer to the cancel prompt. No discards the changes and closes the screen.
    ''' Yes goes through the normal save, so a validation failure leaves the screen open with
    ''' its error summary. Cancel, or any other result, does nothing and editing continues.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        If e.Result = MessageBoxResult.No Then
            ' Discarding does not reload values from the model. The edited values remain in
            ' this instance; only the errors, the error summary, the dirty flag and the popup
            ' are reset.
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            ' Example: the user edits one weight, presses Cancel and answers No. The popup closes,
            ' but this instance still holds the edited weight. If the same instance later saves,
            ' CopyValues writes that weight too.
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            ' Nothing is passed because OnSaveSettings ignores its parameter. This is the exact
            ' path the Save command takes, including the clearing of earlier errors.
            OnSaveSettings(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Writes every screen value into the model. If no model was given at construction, one is
    ''' created here, so Save always has a target. Nothing values are copied as Nothing, except
    ''' MinimumPercentOfAudits.
    ''' </summary>
    Private Sub CopyValues()
        ' The only place a model is created. The new instance becomes m_SettingsModel, so
        ' SettingsModel returns it afterwards. Later saves from this instance write to it again
        ' rather than creating another.
        If IsNothing(m_SettingsModel) Then m_SettingsModel = New VendorRiskAnalysisSetting
        ' Values are copied whatever the Active flags say, so an inactive indicator's threshold
        ' and weight are saved too. For example, a flag switched off over a threshold of 5 saves
        ' the flag as False and the threshold as 5.
        With m_SettingsModel
            .LowVarianceInPriceActive = LowVarianceInPriceActive
            .LowVarianceInPriceThreshold = LowVarianceInPriceThreshold
            .LowVarianceInPriceWeight = LowVarianceInPriceWeight

            .LowVarianceComparedToMaxPriceActive = LowVarianceComparedToMaxPriceActive
            .LowVarianceComparedToMaxPriceThreshold = LowVarianceComparedToMaxPriceThreshold
            .LowVarianceComparedToMaxPriceWeight = LowVarianceComparedToMaxPriceWeight

            .HighPercentAtSamePriceActive = HighPercentAtSamePriceActive
            .HighPercentAtSamePriceThreshold = HighPercentAtSamePriceThreshold
            .HighPercentAtSamePriceWeight = HighPercentAtSamePriceWeight

            .HighVarianceInFormulaPriceActive = HighVarianceInFormulaPriceActive
            .HighVarianceInFormulaPriceThreshold = HighVarianceInFormulaPriceThreshold
            .HighVarianceInFormulaPriceWeight = HighVarianceInFormulaPriceWeight

            .HighAverageinPeerGroupActive = HighAverageinPeerGroupActive
            .HighAverageinPeerGroupThreshold = HighAverageinPeerGroupThreshold
            .HighAverageinPeerGroupWeight = HighAverageinPeerGroupWeight

            .HighAverageComparedToMARActive = HighAverageComparedToMARActive
            ' The Decimal threshold carries any fraction into the model. The Integer thresholds
            ' around it carry only whole numbers.
            .HighAverageComparedToMARThreshold = HighAverageComparedToMARThreshold
            .HighAverageComparedToMARWeight = HighAverageComparedToMARWeight

            .RedeemedPriceHigherThanListPriceActive = RedeemedPriceHigherThanListPriceActive
            .RedeemedPriceHigherThanListPriceThreshold = RedeemedPriceHigherThanListPriceThreshold
            .RedeemedPriceHigherThanListPriceWeight = RedeemedPriceHigherThanListPriceWeight

            .HighPercentOfHighPricedChecksActive = HighPercentOfHighPricedChecksActive
            .HighPercentOfHighPricedChecksThreshold = HighPercentOfHighPricedChecksThreshold
            .HighPercentOfHighPricedChecksWeight = HighPercentOfHighPricedChecksWeight

            .HighVolumeOfWICBusinessActive = HighVolumeOfWICBusinessActive
            .HighVolumeOfWICBusinessThreshold = HighVolumeOfWICBusinessThreshold
            .HighVolumeOfWICBusinessWeight = HighVolumeOfWICBusinessWeight

            .LowVolumeOfWICBusinessActive = LowVolumeOfWICBusinessActive
            .LowVolumeOfWICBusinessThreshold = LowVolumeOfWICBusinessThreshold
            .LowVolumeOfWICBusinessWeight = LowVolumeOfWICBusinessWeight

            .VolumeOfWICBusinessActive = VolumeOfWICBusinessActive
            .VolumeOfWICBusinessThreshold = VolumeOfWICBusinessThreshold
            .VolumeOfWICBusinessWeight = VolumeOfWICBusinessWeight

            .InappropriateVolumeChangeActive = InappropriateVolumeChangeActive
            .InappropriateVolumeChangeThreshold = InappropriateVolumeChangeThreshold
            .InappropriateVolumeChangeWeight = InappropriateVolumeChangeWeight

            .HighIncreaseInVolumeOverTimeActive = HighIncreaseInVolumeOverTimeActive
            .HighIncreaseInVolumeOverTimeThreshold = HighIncreaseInVolumeOverTimeThreshold
            .HighIncreaseInVolumeOverTimeWeight = HighIncreaseInVolumeOverTimeWeight

            .HighPercentOfGeographicAreasWICBusinessActive = HighPercentOfGeographicAreasWICBusinessActive
            .HighPercentOfGeographicAreasWICBusinessThreshold = HighPercentOfGeographicAreasWICBusinessThreshold
            .HighPercentOfGeographicAreasWICBusinessWeight = HighPercentOfGeographicAreasWICBusinessWeight

            .HighWICToTotalSalesRatioActive = HighWICToTotalSalesRatioActive
            .HighWICToTotalSalesRatioThreshold = HighWICToTotalSalesRatioThreshold
            .HighWICToTotalSalesRatioWeight = HighWICToTotalSalesRatioWeight

            .HighWICToSNAPRatioActive = HighWICToSNAPRatioActive
            .HighWICToSNAPRatioThreshold = HighWICToSNAPRatioThreshold
            .HighWICToSNAPRatioWeight = HighWICToSNAPRatioWeight

            .HighWICPlusSNAPToTotalSalesRatioActive = HighWICPlusSNAPToTotalSalesRatioActive
            .HighWICPlusSNAPToTotalSalesRatioThreshold = HighWICPlusSNAPToTotalSalesRatioThreshold
            .HighWICPlusSNAPToTotalSalesRatioWeight = HighWICPlusSNAPToTotalSalesRatioWeight

            .MultipleParticipantComplaintsActive = MultipleParticipantComplaintsActive
            .MultipleParticipantComplaintsThreshold = MultipleParticipantComplaintsThreshold
            .MultipleParticipantComplaintsWeight = MultipleParticipantComplaintsWeight

            .CountOfSalesOutsideServiceAreaActive = CountOfSalesOutsideServiceAreaActive
            .CountOfSalesOutsideServiceAreaThreshold = CountOfSalesOutsideServiceAreaThreshold
            .CountOfSalesOutsideServiceAreaWeight = CountOfSalesOutsideServiceAreaWeight

            .TotalSalesOutsideServiceAreaActive = TotalSalesOutsideServiceAreaActive
            .TotalSalesOutsideServiceAreaThreshold = TotalSalesOutsideServiceAreaThreshold
            .TotalSalesOutsideServiceAreaWeight = TotalSalesOutsideServiceAreaWeight

            .HighHealthRiskRedemptionActive = HighHealthRiskRedemptionActive
            .HighHealthRiskRedemptionThreshold = HighHealthRiskRedemptionThreshold
            .HighHealthRiskRedemptionWeight = HighHealthRiskRedemptionWeight

            .ConsecutiveCheckNumbersActive = ConsecutiveCheckNumbersActive
            .ConsecutiveCheckNumbersThreshold = ConsecutiveCheckNumbersThreshold
            .ConsecutiveCheckNumbersWeight = ConsecutiveCheckNumbersWeight

            .ExcessiveNumberOfCheckErrosActive = ExcessiveNumberOfCheckErrosActive
            .ExcessiveNumberOfCheckErrosThreshold = ExcessiveNumberOfCheckErrosThreshold
            .ExcessiveNumberOfCheckErrosWeight = ExcessiveNumberOfCheckErrosWeight

            .RecordedInvestigationsActive = RecordedInvestigationsActive
            .RecordedInvestigationsThreshold = RecordedInvestigationsThreshold
            .RecordedInvestigationsWeight = RecordedInvestigationsWeight

            .NewVendorActive = NewVendorActive
            .NewVendorThreshold = NewVendorThreshold
            .NewVendorWeight = NewVendorWeight

            .MonitorVisitIssuesActive = MonitorVisitIssuesActive
            .MonitorVisitIssuesThreshold = MonitorVisitIssuesThreshold
            .MonitorVisitIssuesWeight = MonitorVisitIssuesWeight

            .VendorWithSanctionsActive = VendorWithSanctionsActive
            .VendorWithSanctionsThreshold = VendorWithSanctionsThreshold
            .VendorWithSanctionsWeight = VendorWithSanctionsWeight

            .HighShelfPricesInPeerGroupActive = HighShelfPricesInPeerGroupActive
            .HighShelfPricesInPeerGroupThreshold = HighShelfPricesInPeerGroupThreshold
            .HighShelfPricesInPeerGroupWeight = HighShelfPricesInPeerGroupWeight

            .MissedTrainingActive = MissedTrainingActive
            .MissedTrainingThreshold = MissedTrainingThreshold
            .MissedTrainingWeight = MissedTrainingWeight

            ' .Value is read only when the property holds a number; otherwise the model keeps
            ' its own value. ValidateCheck does not check this field.
            ' SetValues always gives it a number when a model was loaded.
            If MinimumPercentOfAudits.HasValue Then .MinimumPercentOfAudits = MinimumPercentOfAudits.Value
            .TotalRiskScoreThreshold = TotalRiskScoreThreshold

            '---- Maintain Screen -----
            .HighPercentOfManualFoodInstrumentsActive = HighPercentOfManualFoodInstrumentsActive
            .HighPercentOfManualFoodInstrumentsThreshold = HighPercentOfManualFoodInstrumentsThreshold
            .HighPercentOfManualFoodInstrumentsWeight = HighPercentOfManualFoodInstrumentsWeight

            .AssociationsWithKnownViolatorsActive = AssociationsWithKnownViolatorsActive
            .AssociationsWithKnownViolatorsThreshold = AssociationsWithKnownViolatorsThreshold
            .AssociationsWithKnownViolatorsWeight = AssociationsWithKnownViolatorsWeight

            .OwnershipsWithKnownViolatorsActive = OwnershipsWithKnownViolatorsActive
            .OwnershipsWithKnownViolatorsThreshold = OwnershipsWithKnownViolatorsThreshold
            .OwnershipsWithKnownViolatorsWeight = OwnershipsWithKnownViolatorsWeight

            .OccurencesWithInsufficientInventoryActive = OccurencesWithInsufficientInventoryActive
            .OccurencesWithInsufficientInventoryThreshold = OccurencesWithInsufficientInventoryThreshold
            .OccurencesWithInsufficientInventoryWeight = OccurencesWithInsufficientInventoryWeight

            ' This is the derived flag, so the saved Active always matches the saved
            ' threshold. For example, a threshold of 0 saves Active as False.
            .RandomlySelectedActive = RandomlySelectedActive
            ' The threshold is saved even when the derived flag above is False. A threshold of 0
            ' is stored as 0 beside Active False.
            .RandomlySelectedThreshold = RandomlySelectedThreshold
            ' The same number as TotalRiskScoreThreshold above. For example, a total risk
            ' score threshold of 40 stores 40 in both model fields.
            .RandomlySelectedWeight = RandomlySelectedWeight

        End With
    End Sub

    ''' <summary>
    ''' Collects every error in one pass instead of stopping at the first, so the summary lists
    ''' all missing entries together. An active indicator needs both a threshold and a weight.
    ''' An inactive one may leave both blank. Only presence is checked for these values, not
    ''' their size. Every error uses the "RiskSettings" key.
    ''' </summary>
    Private Function ValidateCheck() As Boolean
        ' Errors are added in the order of these checks, which differs from the order of the
        ' fields. HighPercentOfManualFoodInstruments is checked right after
        ' ConsecutiveCheckNumbers. The random-selection checks sit between NewVendor and
        ' MonitorVisitIssues, and TotalRiskScoreThreshold is checked last.
        If LowVarianceInPriceActive Then
            If Not LowVarianceInPriceThreshold.HasValue Then
                ' Example: LowVarianceInPriceActive True, threshold Nothing and weight 2 adds one
                ' error. It is built by inserting SettingsModel.LowVarianceInPriceName into
                ' RiskSettingThresholdRequired. With both values blank, two errors are added. With
                ' the flag False, nothing is added whatever the values.
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.LowVarianceInPriceName), MessageType.Erratum)
            End If
            If Not LowVarianceInPriceWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.LowVarianceInPriceName), MessageType.Erratum)
            End If
        End If

        ' Labels come from SettingsModel name members that do not always match the property being
        ' checked. For example, this indicator uses LowVarianceComparedToMaximumName,
        ' HighAverageinPeerGroup uses HighAveragePriceInPeerGroupName and MonitorVisitIssues uses
        ' MonitoringVisitIssuesName. Renaming a property therefore does not reveal its label line
        ' by search.
        If LowVarianceComparedToMaxPriceActive Then
            If Not LowVarianceComparedToMaxPriceThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.LowVarianceComparedToMaximumName), MessageType.Erratum)
            End If
            If Not LowVarianceComparedToMaxPriceWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.LowVarianceComparedToMaximumName), MessageType.Erratum)
            End If
        End If

        If HighPercentAtSamePriceActive Then
            If Not HighPercentAtSamePriceThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighPercentAtSamePriceName), MessageType.Erratum)
            End If
            If Not HighPercentAtSamePriceWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighPercentAtSamePriceName), MessageType.Erratum)
            End If
        End If

        If HighVarianceInFormulaPriceActive Then
            If Not HighVarianceInFormulaPriceThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighVarianceInFormulaPriceName), MessageType.Erratum)
            End If
            If Not HighVarianceInFormulaPriceWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighVarianceInFormulaPriceName), MessageType.Erratum)
            End If
        End If

        If HighAverageinPeerGroupActive Then
            If Not HighAverageinPeerGroupThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighAveragePriceInPeerGroupName), MessageType.Erratum)
            End If
            If Not HighAverageinPeerGroupWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighAveragePriceInPeerGroupName), MessageType.Erratum)
            End If
        End If

        If HighAverageComparedToMARActive Then
            If Not HighAverageComparedToMARThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighAveragePriceComparedToMARName), MessageType.Erratum)
            End If
            If Not HighAverageComparedToMARWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighAveragePriceComparedToMARName), MessageType.Erratum)
            End If
        End If

        If RedeemedPriceHigherThanListPriceActive Then
            If Not RedeemedPriceHigherThanListPriceThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.RedeemedPriceHigherThanListPriceName), MessageType.Erratum)
            End If
            If Not RedeemedPriceHigherThanListPriceWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.RedeemedPriceHigherThanListPriceName), MessageType.Erratum)
            End If
        End If

        If HighPercentOfHighPricedChecksActive Then
            If Not HighPercentOfHighPricedChecksThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighPercentOfHighPricedchecksName), MessageType.Erratum)
            End If
            If Not HighPercentOfHighPricedChecksWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighPercentOfHighPricedchecksName), MessageType.Erratum)
            End If
        End If

        If HighVolumeOfWICBusinessActive Then
            If Not HighVolumeOfWICBusinessThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighVolumeOfWICBusinessName), MessageType.Erratum)
            End If
            If Not HighVolumeOfWICBusinessWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighVolumeOfWICBusinessName), MessageType.Erratum)
            End If
        End If

        If LowVolumeOfWICBusinessActive Then
            If Not LowVolumeOfWICBusinessThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.LowVolumeOfWICBusinessName), MessageType.Erratum)
            End If
            If Not LowVolumeOfWICBusinessWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.LowVolumeOfWICBusinessName), MessageType.Erratum)
            End If
        End If

        If VolumeOfWICBusinessActive Then
            If Not VolumeOfWICBusinessThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.VolumeOfWICBusinessName), MessageType.Erratum)
            End If
            If Not VolumeOfWICBusinessWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.VolumeOfWICBusinessName), MessageType.Erratum)
            End If
        End If

        If InappropriateVolumeChangeActive Then
            If Not InappropriateVolumeChangeThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.InappropiateVolumeChangeName), MessageType.Erratum)
            End If
            If Not InappropriateVolumeChangeWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.InappropiateVolumeChangeName), MessageType.Erratum)
            End If
        End If

        If HighIncreaseInVolumeOverTimeActive Then
            If Not HighIncreaseInVolumeOverTimeThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighIncreaseInVolumeOverTimeName), MessageType.Erratum)
            End If
            If Not HighIncreaseInVolumeOverTimeWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighIncreaseInVolumeOverTimeName), MessageType.Erratum)
            End If
        End If

        If HighPercentOfGeographicAreasWICBusinessActive Then
            If Not HighPercentOfGeographicAreasWICBusinessThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighPercentOfGeographicAreaWICBusinessName), MessageType.Erratum)
            End If
            If Not HighPercentOfGeographicAreasWICBusinessWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighPercentOfGeographicAreaWICBusinessName), MessageType.Erratum)
            End If
        End If

        If HighWICToTotalSalesRatioActive Then
            If Not HighWICToTotalSalesRatioThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighWICToTotalSalesRatioName), MessageType.Erratum)
            End If
            If Not HighWICToTotalSalesRatioWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighWICToTotalSalesRatioName), MessageType.Erratum)
            End If
        End If

        If HighWICToSNAPRatioActive Then
            If Not HighWICToSNAPRatioThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighWICToSNAPRatioName), MessageType.Erratum)
            End If
            If Not HighWICToSNAPRatioWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighWICToSNAPRatioName), MessageType.Erratum)
            End If
        End If

        If HighWICPlusSNAPToTotalSalesRatioActive Then
            If Not HighWICPlusSNAPToTotalSalesRatioThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighWICPlusSNAPToTotalSalesRatioName), MessageType.Erratum)
            End If
            If Not HighWICPlusSNAPToTotalSalesRatioWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighWICPlusSNAPToTotalSalesRatioName), MessageType.Erratum)
            End If
        End If

        If MultipleParticipantComplaintsActive Then
            If Not MultipleParticipantComplaintsThreshold.HasValue Then
                ' Decimal thresholds are checked the same way as the Integer ones above. A
                ' fractional entry such as 2.5 is held and passes.
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.MultipleParticipantComplaintsName), MessageType.Erratum)
            End If
            If Not MultipleParticipantComplaintsWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.MultipleParticipantComplaintsName), MessageType.Erratum)
            End If
        End If

        If CountOfSalesOutsideServiceAreaActive Then
            If Not CountOfSalesOutsideServiceAreaThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.CountOfSalesOutsideServiceAreaName), MessageType.Erratum)
            End If
            If Not CountOfSalesOutsideServiceAreaWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.CountOfSalesOutsideServiceAreaName), MessageType.Erratum)
            End If
        End If

        If TotalSalesOutsideServiceAreaActive Then
            If Not TotalSalesOutsideServiceAreaThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.TotalSalesOutsideServiceAreaName), MessageType.Erratum)
            End If
            If Not TotalSalesOutsideServiceAreaWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.TotalSalesOutsideServiceAreaName), MessageType.Erratum)
            End If
        End If

        If HighHealthRiskRedemptionActive Then
            If Not HighHealthRiskRedemptionThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighHealthRiskRedemptionName), MessageType.Erratum)
            End If
            If Not HighHealthRiskRedemptionWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighHealthRiskRedemptionName), MessageType.Erratum)
            End If
        End If

        If ConsecutiveCheckNumbersActive Then
            If Not ConsecutiveCheckNumbersThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.ConsecutiveCheckNumbersName), MessageType.Erratum)
            End If
            If Not ConsecutiveCheckNumbersWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.ConsecutiveCheckNumbersName), MessageType.Erratum)
            End If
        End If

        If HighPercentOfManualFoodInstrumentsActive Then
            If Not HighPercentOfManualFoodInstrumentsThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighPercentOfManualFoodInstrumentsName), MessageType.Erratum)
            End If
            If Not HighPercentOfManualFoodInstrumentsWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighPercentOfManualFoodInstrumentsName), MessageType.Erratum)
            End If
        End If

        If ExcessiveNumberOfCheckErrosActive Then
            If Not ExcessiveNumberOfCheckErrosThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.ExcessiveNumberOfCheckErrorsName), MessageType.Erratum)
            End If
            If Not ExcessiveNumberOfCheckErrosWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.ExcessiveNumberOfCheckErrorsName), MessageType.Erratum)
            End If
        End If

        If VendorWithSanctionsActive Then
            If Not VendorWithSanctionsThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.VendorWithSanctionsName), MessageType.Erratum)
            End If
            If Not VendorWithSanctionsWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.VendorWithSanctionsName), MessageType.Erratum)
            End If
        End If

        If RecordedInvestigationsActive Then
            If Not RecordedInvestigationsThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.RecordedInvestigationsName), MessageType.Erratum)
            End If
            If Not RecordedInvestigationsWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.RecordedInvestigationsName), MessageType.Erratum)
            End If
        End If

        If AssociationsWithKnownViolatorsActive Then
            If Not AssociationsWithKnownViolatorsThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.AssociationsWithKnownViolatorsName), MessageType.Erratum)
            End If
            If Not AssociationsWithKnownViolatorsWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.AssociationsWithKnownViolatorsName), MessageType.Erratum)
            End If
        End If

        If OwnershipsWithKnownViolatorsActive Then
            If Not OwnershipsWithKnownViolatorsThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.OwnershipsWithKnownViolatorsName), MessageType.Erratum)
            End If
            If Not OwnershipsWithKnownViolatorsWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.OwnershipsWithKnownViolatorsName), MessageType.Erratum)
            End If
        End If

        If OccurencesWithInsufficientInventoryActive Then
            If Not OccurencesWithInsufficientInventoryThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.OccurencesWithInsufficientInventoryName), MessageType.Erratum)
            End If
            If Not OccurencesWithInsufficientInventoryWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.OccurencesWithInsufficientInventoryName), MessageType.Erratum)
            End If
        End If

        If NewVendorActive Then
            If Not NewVendorThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.NewVendorName), MessageType.Erratum)
            End If
            If Not NewVendorWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.NewVendorName), MessageType.Erratum)
            End If
        End If

        'Note that Random is Mandatory.  This is different than what was originally requested, but was done to increase the functionality of VRAA
        If Not RandomlySelectedThreshold.HasValue Then
            ' The random-selection entries are required whether or not RandomlySelectedActive
            ' is set. Their messages use a fixed label instead of a name from SettingsModel.
            AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, "Minimum Percent of Audits"), MessageType.Erratum)
        ElseIf Not (Decimal.Zero <= RandomlySelectedThreshold.Value AndAlso RandomlySelectedThreshold.Value <= 100) Then
            ' Reached only when the threshold holds a number outside 0 to 100 inclusive. For
            ' example, -1 and 100.5 land here, while 0 and 100 pass. The range here includes 0 but
            ' the setter's range for Active does not, so a threshold of 0 saves without error and
            ' with Active False.
            AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdBetween, "Minimum Percent of Audits"), MessageType.Erratum)
        End If
        ' Because this weight mirrors TotalRiskScoreThreshold, a blank total risk score
        ' threshold produces this error and the one further down together.
        If Not RandomlySelectedWeight.HasValue Then
            ' No range is applied to the weight. Once it holds any number, including 0 or a
            ' negative value, this check passes.
            AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, "Minimum Percent of Audits"), MessageType.Erratum)
        End If

        If MonitorVisitIssuesActive Then
            If Not MonitorVisitIssuesThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.MonitoringVisitIssuesName), MessageType.Erratum)
            End If
            If Not MonitorVisitIssuesWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.MonitoringVisitIssuesName), MessageType.Erratum)
            End If
        End If

        If HighShelfPricesInPeerGroupActive Then
            If Not HighShelfPricesInPeerGroupThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.HighShelfPricesInPeerGroupName), MessageType.Erratum)
            End If
            If Not HighShelfPricesInPeerGroupWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.HighShelfPricesInPeerGroupName), MessageType.Erratum)
            End If
        End If

        If MissedTrainingActive Then
            If Not MissedTrainingThreshold.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.MissedTrainingName), MessageType.Erratum)
            End If
            If Not MissedTrainingWeight.HasValue Then
                AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingWeightRequired, SettingsModel.MissedTrainingName), MessageType.Erratum)
            End If
        End If

        ' Required regardless of any indicator flag. Leaving it blank also empties
        ' RandomlySelectedWeight, which triggers the weight error above as well.
        If Not TotalRiskScoreThreshold.HasValue Then
            ' Uses the RiskSettingThresholdRequired message with
            ' SettingsModel.TotalHighRiskAssessmentName as its label. No range is checked, so any
            ' number passes.
            AddValidationError("RiskSettings", String.Format(StringTable.Vendor.ValidationErrorMessages.RiskSettingThresholdRequired, SettingsModel.TotalHighRiskAssessmentName), MessageType.Erratum)
        End If

        ' This counts every entry in ValidationErrors, including any not added in this method.
        ' OnSaveSettings clears the list before calling, so only this pass's errors count.
        Return (ValidationErrors.Count = 0)
    End Function

End Class
