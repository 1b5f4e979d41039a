' Drives a vendor risk analysis page: it loads scoring settings and FI settings, builds four
' selectable filter lists, runs the analysis for a date range and shows each vendor's result as a
' VendorRiskAnalysisItem row with high-risk totals. The RunAnalysis or Refresh command goes
' through OnRunAnalysis to OnThreadedRun, which validates the dates, hands CreateFilter's result
' to the model and then calls UpdateCounts. The steps must happen in order: a run enables Save,
' and only a save enables random risk assignment and investigation creation.
' m_ModelRiskAnalysisSettings feeds the column-order properties, the visibility properties and
' every result row, while m_ModelVendorToVendorRiskAnalysis carries the last result into counting
' and saving.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Common.WebServices
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' The class declares no members for INotShowVendorHeader. Under Visual Basic's explicit Implements
''' rule, that means the interface has no members, so implementing it only tags the type. Most state
''' lives in the model objects held in the fields below. The public properties either pass straight
''' through to those objects or hold page-only flags that bindings read.
''' </summary>
Public Class VendorRiskAnalysis
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Declarations"
#Region "Models"
    ''' <summary>
    ''' The one analysis record for this page, created empty in the constructor. StartDate and
    ''' EndDate read and write its date fields directly, with Date.MinValue standing for "no date".
    ''' OnSave stamps the settings IDs and the result list onto it before saving.
    ''' OnCreateInvestigations and OnAssignRandomRisk call further model methods on this same
    ''' instance.
    ''' </summary>
    Private m_ModelRiskAnalysis As Global.Tormevo.Model.VendorRiskAnalysis
    ''' <summary>
    ''' Stays Nothing until OnThreadedRun completes a valid run. After that it holds the raw
    ''' per-vendor results. UpdateCounts counts over this list, and OnSave attaches it to the
    ''' analysis record, so both depend on a run having happened first.
    ''' </summary>
    Private m_ModelVendorToVendorRiskAnalysis As List(Of Global.Tormevo.Model.VendorToVendorRiskAnalysis)
    ''' <summary>
    ''' The field initializer creates an empty object, but the constructor replaces it with the
    ''' result of GetRiskSettings before anything reads it. OnRiskSettingsPopupClosed replaces it
    ''' again through the ModelRiskAnalysisSettings setter. Every *Order and *Visible property reads
    ''' this object, so replacing it changes their values at once.
    ''' </summary>
    Private m_ModelRiskAnalysisSettings As Global.Tormevo.Model.VendorRiskAnalysisSetting = New Global.Tormevo.Model.VendorRiskAnalysisSetting
    ''' <summary>
    ''' Also replaced in the constructor, by GetCurrentFITypeSettings, which may return Nothing. The
    ''' constructor handles that case by leaving RunAnalysisEnabled False, and CanRunAnalysis
    ''' refuses to run while it is Nothing. Its food instrument type links supply the
    ''' FoodInstrumentTypeIDs used in CreateFilter.
    ''' </summary>
    Private m_ModelRiskAnalysisFISettings As Global.Tormevo.Model.VendorRiskAnalysisFISetting = New Global.Tormevo.Model.VendorRiskAnalysisFISetting
#End Region

#Region "ViewModels"
    ' NOTE: Audit Details for the page are the Audit Details for the Risk Analysis settings
    ' NOTE: These are saved by choosing the Risk Settings setup icon, and pressing the save button
    Public Property AuditDetailsVM As AuditDetails

#End Region

#Region "Private Members for Properties"

#Region "Page Viewmodel Properties"
    ''' <summary>
    ''' The collection instance is replaced wholesale, not edited in place. OnThreadedRun assigns a
    ''' new collection each run through the VendorRiskAnalysisItems setter. That setter recomputes
    ''' PageIsDirty from the new count.
    ''' </summary>
    Private m_VendorRiskAnalysisItems As ObservableCollection(Of VendorRiskAnalysisItem) = New ObservableCollection(Of VendorRiskAnalysisItem)
    ''' <summary>
    ''' Holds two different counts at different times. The constructor sets it to the number of
    ''' authorized vendors for the user's state agency. After a run, UpdateCounts sets it to the
    ''' number of rows the analysis returned.
    ''' </summary>
    Private m_VendorCount As Integer
    ''' <summary>
    ''' Percentage of high-risk rows out of VendorCount, from 0 to 100. UpdateCounts rounds it to
    ''' one decimal place.
    ''' </summary>
    Private m_PercentOfHighRisk As Decimal
    Private m_CountOfHighRisk As Integer
    Private m_SelectedVendor As VendorRiskAnalysisItem


    ''' <summary>
    ''' The constructor writes the field directly, so no change notification fires while the page is
    ''' being built. Later updates go through the property. The value is True only when the FI
    ''' settings exist and link at least one food instrument type.
    ''' </summary>
    Private m_RunAnalysisEnabled As Boolean
    ''' <summary>
    ''' GetPeerGroups replaces this list through the PeerGroups setter. The geographic area, store
    ''' type and formula supplier lists are filled by calling Add on these initial instances. Their
    ''' setters raise no notification, so replacing one of those lists later would not reach the
    ''' view.
    ''' </summary>
    Private m_PeerGroups As List(Of Global.Tormevo.Clinic.ViewModel.PeerGroupFilterItem) = New List(Of Global.Tormevo.Clinic.ViewModel.PeerGroupFilterItem)
    ''' <summary>
    ''' Each All* flag acts as a master checkbox. Setting it to True or False copies that value into
    ''' the Selected flag of every item in the matching list. Clearing a single item does not reset
    ''' the flag.
    ''' </summary>
    Private m_AllPeerGroups As Boolean
    Private m_GeographicAreas As List(Of Global.Tormevo.Clinic.ViewModel.GeographicAreaFilterItem) = New List(Of Global.Tormevo.Clinic.ViewModel.GeographicAreaFilterItem)
    Private m_AllGeographicAreas As Boolean
    Private m_StoreTypes As List(Of Global.Tormevo.Clinic.ViewModel.StoreTypeFilterItem) = New List(Of Global.Tormevo.Clinic.ViewModel.StoreTypeFilterItem)
    Private m_AllStoreTypes As Boolean
    Private m_FormulaSuppliers As List(Of Global.Tormevo.Clinic.ViewModel.FormulaSupplierFilterItem) = New List(Of Global.Tormevo.Clinic.ViewModel.FormulaSupplierFilterItem)
    Private m_AllFormulaSuppliers As Boolean

    ''' <summary>
    ''' These four start False. SaveEnabled and DataGridEnabled turn on after the first valid run.
    ''' AssignRandomRiskEnabled and CreateInvestigationsEnabled turn on only in OnSave.
    ''' </summary>
    Private m_SaveEnabled As Boolean = False
    Private m_DataGridEnabled As Boolean = False
    Private m_AssignRandomRiskEnabled As Boolean = False
    Private m_CreateInvestigationsEnabled As Boolean = False
    ''' <summary>
    ''' Tip and calculation columns start with only the calculation values shown. The TipVisible and
    ''' CalcVisible setters keep at least one of the two on.
    ''' </summary>
    Private m_TipVisible As Boolean = False
    Private m_CalcVisible As Boolean = True
    ''' <summary>
    ''' With m_CalcVisible, this decides the widths ResizeColumns picks. It only matters while the
    ''' calculation columns are hidden.
    ''' </summary>
    Private m_ScoreVisible As Boolean = True
    ''' <summary>
    ''' No change notification is raised for this flag. CreateFilter reads it at run time to decide
    ''' whether to add a vendor status exclusion.
    ''' </summary>
    Private m_AnalyseTerminatedVendors As Boolean
#End Region

#End Region
#End Region

#Region "INotifyPropertyChanged for public properties"

#Region "Page Viewmodel Properties"
    ''' <summary>
    ''' A new popup view model is created each time its popup opens, wrapping the current settings
    ''' model. The page listens for that popup's SaveButtonPressed event to reload settings.
    ''' </summary>
    Private m_RiskAnalysisSettings As VendorRiskAnalysisSettings
    Private m_RiskAnalysisFISettings As VendorRiskAnalysisFISettings

    ''' <summary>
    ''' Created in the constructor and handed to both settings popups, so the page and its popups
    ''' show messages through one message box view model.
    ''' </summary>
    Private m_MessageBoxVM As MessageBoxVM
#End Region

#End Region

#Region "Properties bound to Fields"

#Region "Command Enablers"
    ''' <summary>
    ''' The setter raises notification only for this property's own name. The *Order and *Visible
    ''' properties read through this object and raise nothing themselves, so
    ''' OnRiskSettingsPopupClosed follows the assignment with a parameterless RaisePropertyChanged
    ''' call.
    ''' </summary>
    Public Property ModelRiskAnalysisSettings As Global.Tormevo.Model.VendorRiskAnalysisSetting
        Get
            Return m_ModelRiskAnalysisSettings
        End Get
        Set(ByVal value As Global.Tormevo.Model.VendorRiskAnalysisSetting)
            m_ModelRiskAnalysisSettings = value
            RaisePropertyChanged("ModelRiskAnalysisSettings")
        End Set
    End Property

    ''' <summary>
    ''' Bound by the view as the run button's enabled state. The RunAnalysis and Refresh commands
    ''' use CanRunAnalysis as their own guard, which is a separate test. OnFISettingsPopupClosed
    ''' recomputes this flag after the FI settings are saved.
    ''' </summary>
    Public Property RunAnalysisEnabled As Boolean
        Get
            Return m_RunAnalysisEnabled
        End Get
        Set(value As Boolean)
            m_RunAnalysisEnabled = value
            RaisePropertyChanged("RunAnalysisEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Set in OnSave from the randomly-selected settings and the rows' random scores. Cleared after
    ''' a run, after random assignment and after investigations are created, so random assignment
    ''' can be triggered once per save.
    ''' </summary>
    Public Property AssignRandomRiskEnabled As Boolean
        Get
            Return m_AssignRandomRiskEnabled
        End Get
        Set(value As Boolean)
            m_AssignRandomRiskEnabled = value
            RaisePropertyChanged("AssignRandomRiskEnabled")
        End Set
    End Property

    ''' <summary>
    ''' True only after OnSave. A new run clears it, so investigations are always created from a
    ''' saved analysis.
    ''' </summary>
    Public Property CreateInvestigationsEnabled As Boolean
        Get
            Return m_CreateInvestigationsEnabled
        End Get
        Set(value As Boolean)
            m_CreateInvestigationsEnabled = value
            RaisePropertyChanged("CreateInvestigationsEnabled")
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Setter raises notification. It is written by the constructor and by UpdateCounts.
    ''' </summary>
    Public Property VendorCount As Integer
        Get
            Return m_VendorCount
        End Get
        Set(value As Integer)
            m_VendorCount = value
            RaisePropertyChanged("VendorCount")
        End Set
    End Property
    ''' <summary>
    ''' Number of result rows whose TotalHighRiskAssessment reaches the TotalRiskScoreThreshold
    ''' setting. UpdateCounts computes it.
    ''' </summary>
    Public Property CountOfHighRisk As Integer
        Get
            Return m_CountOfHighRisk
        End Get
        Set(value As Integer)
            m_CountOfHighRisk = value
            RaisePropertyChanged("CountOfHighRisk")
        End Set
    End Property

    ''' <summary>
    ''' Written only by UpdateCounts, which guards the zero-vendor case by setting 0.
    ''' </summary>
    Public Property PercentOfHighRisk As Decimal
        Get
            Return m_PercentOfHighRisk
        End Get
        Set(value As Decimal)
            m_PercentOfHighRisk = value
            RaisePropertyChanged("PercentOfHighRisk")
        End Set
    End Property

#Region "Setting Order"
    ''' <summary>
    ''' Every *Order property in this region reads and writes the matching field on
    ''' m_ModelRiskAnalysisSettings, with no local copy. A column reorder in the view therefore
    ''' edits the settings model in memory. OnSaveColumnOrder persists it by saving that model.
    ''' </summary>
    Public Property TotalRiskOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.TotalRiskOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.TotalRiskOrder = value
            RaisePropertyChanged("TotalRiskOrder")
        End Set
    End Property
    Public Property LowVarianceInPriceOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.LowVarianceInPriceOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.LowVarianceInPriceOrder = value
            RaisePropertyChanged("LowVarianceInPriceOrder")
        End Set
    End Property
    ''' <summary>
    ''' The bound name says NTE, but the value is stored in the model's
    ''' LowVarianceComparedToMaxPriceOrder field. Renaming either side needs the view binding and
    ''' the model field kept in step.
    ''' </summary>
    Public Property LowVarianceComparedToNTEPriceOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.LowVarianceComparedToMaxPriceOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.LowVarianceComparedToMaxPriceOrder = value
            RaisePropertyChanged("LowVarianceComparedToNTEPriceOrder")
        End Set
    End Property
    Public Property HighPercentAtSamePriceOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighPercentAtSamePriceOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighPercentAtSamePriceOrder = value
            RaisePropertyChanged("HighPercentAtSamePriceOrder")
        End Set
    End Property
    ''' <summary>
    ''' Pairs with the HighVarianceInFormulaPrice visibility and tooltip members, even though its
    ''' own name and model field say OrderPrice.
    ''' </summary>
    Public Property HighVarianceInOrderPriceOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighVarianceInOrderPriceOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighVarianceInOrderPriceOrder = value
            RaisePropertyChanged("HighVarianceInOrderPriceOrder")
        End Set
    End Property
    Public Property HighAverageinPeerGroupOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighAverageinPeerGroupOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighAverageinPeerGroupOrder = value
            RaisePropertyChanged("HighAverageinPeerGroupOrder")
        End Set
    End Property
    Public Property HighAverageComparedToMAROrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighAverageComparedToMAROrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighAverageComparedToMAROrder = value
            RaisePropertyChanged("HighAverageComparedToMAROrder")
        End Set
    End Property
    Public Property RedeemedPriceHigherThanListPriceOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.RedeemedPriceHigherThanListPriceOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.RedeemedPriceHigherThanListPriceOrder = value
            RaisePropertyChanged("RedeemedPriceHigherThanListPriceOrder")
        End Set
    End Property
    Public Property HighPercentOfHighPricedChecksOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighPercentOfHighPricedChecksOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighPercentOfHighPricedChecksOrder = value
            RaisePropertyChanged("HighPercentOfHighPricedChecksOrder")
        End Set
    End Property

    ''' <summary>
    ''' The volume and ratio indicators that follow use the same pass-through pattern. Each property
    ''' name matches its model field name exactly.
    ''' </summary>
    Public Property HighVolumeOfWICBusinessOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighVolumeOfWICBusinessOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighVolumeOfWICBusinessOrder = value
            RaisePropertyChanged("HighVolumeOfWICBusinessOrder")
        End Set
    End Property
    Public Property LowVolumeOfWICBusinessOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.LowVolumeOfWICBusinessOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.LowVolumeOfWICBusinessOrder = value
            RaisePropertyChanged("LowVolumeOfWICBusinessOrder")
        End Set
    End Property
    Public Property VolumeOfWICBusinessOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.VolumeOfWICBusinessOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.VolumeOfWICBusinessOrder = value
            RaisePropertyChanged("VolumeOfWICBusinessOrder")
        End Set
    End Property
    Public Property InappropriateVolumeChangeOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.InappropriateVolumeChangeOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.InappropriateVolumeChangeOrder = value
            RaisePropertyChanged("InappropriateVolumeChangeOrder")
        End Set
    End Property
    Public Property HighIncreaseInVolumeOverTimeOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighIncreaseInVolumeOverTimeOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighIncreaseInVolumeOverTimeOrder = value
            RaisePropertyChanged("HighIncreaseInVolumeOverTimeOrder")
        End Set
    End Property
    Public Property HighPercentOfGeographicAreasWICBusinessOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighPercentOfGeographicAreasWICBusinessOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighPercentOfGeographicAreasWICBusinessOrder = value
            RaisePropertyChanged("HighPercentOfGeographicAreasWICBusinessOrder")
        End Set
    End Property
    Public Property HighWICToTotalSalesRatioOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighWICToTotalSalesRatioOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighWICToTotalSalesRatioOrder = value
            RaisePropertyChanged("HighWICToTotalSalesRatioOrder")
        End Set
    End Property
    Public Property HighWICToSNAPRatioOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighWICToSNAPRatioOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighWICToSNAPRatioOrder = value
            RaisePropertyChanged("HighWICToSNAPRatioOrder")
        End Set
    End Property
    Public Property HighWICPlusSNAPToTotalSalesRatioOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighWICPlusSNAPToTotalSalesRatioOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighWICPlusSNAPToTotalSalesRatioOrder = value
            RaisePropertyChanged("HighWICPlusSNAPToTotalSalesRatioOrder")
        End Set
    End Property

    ''' <summary>
    ''' Same pass-through pattern for the complaint, service area, redemption and check indicators.
    ''' </summary>
    Public Property MultipleParticipantComplaintsOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.MultipleParticipantComplaintsOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.MultipleParticipantComplaintsOrder = value
            RaisePropertyChanged("MultipleParticipantComplaintsOrder")
        End Set
    End Property
    Public Property CountOfSalesOutsideServiceAreaOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.CountOfSalesOutsideServiceAreaOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.CountOfSalesOutsideServiceAreaOrder = value
            RaisePropertyChanged("CountOfSalesOutsideServiceAreaOrder")
        End Set
    End Property
    Public Property TotalSalesOutsideServiceAreaOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.TotalSalesOutsideServiceAreaOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.TotalSalesOutsideServiceAreaOrder = value
            RaisePropertyChanged("TotalSalesOutsideServiceAreaOrder")
        End Set
    End Property
    Public Property HighHealthRiskRedemptionOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighHealthRiskRedemptionOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighHealthRiskRedemptionOrder = value
            RaisePropertyChanged("HighHealthRiskRedemptionOrder")
        End Set
    End Property
    Public Property ConsecutiveCheckNumbersOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.ConsecutiveCheckNumbersOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.ConsecutiveCheckNumbersOrder = value
            RaisePropertyChanged("ConsecutiveCheckNumbersOrder")
        End Set
    End Property
    Public Property ExcessiveNumberOfCheckErrosOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.ExcessiveNumberOfCheckErrosOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.ExcessiveNumberOfCheckErrosOrder = value
            RaisePropertyChanged("ExcessiveNumberOfCheckErrosOrder")
        End Set
    End Property

    ''' <summary>
    ''' Same pass-through pattern for the investigation, vendor status, training and ownership
    ''' indicators, through RandomlySelectedOrder at the end of the region.
    ''' </summary>
    Public Property RecordedInvestigationsOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.RecordedInvestigationsOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.RecordedInvestigationsOrder = value
            RaisePropertyChanged("RecordedInvestigationsOrder")
        End Set
    End Property

    Public Property NewVendorOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.NewVendorOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.NewVendorOrder = value
            RaisePropertyChanged("NewVendorOrder")
        End Set
    End Property

    Public Property MonitorVisitIssuesOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.MonitorVisitIssuesOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.MonitorVisitIssuesOrder = value
            RaisePropertyChanged("MonitorVisitIssuesOrder")
        End Set
    End Property

    Public Property VendorWithSanctionsOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.VendorWithSanctionsOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.VendorWithSanctionsOrder = value
            RaisePropertyChanged("VendorWithSanctionsOrder")
        End Set
    End Property
    Public Property HighShelfPricesInPeerGroupOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighShelfPricesInPeerGroupOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighShelfPricesInPeerGroupOrder = value
            RaisePropertyChanged("HighShelfPricesInPeerGroupOrder")
        End Set
    End Property
    Public Property MissedTrainingOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.MissedTrainingOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.MissedTrainingOrder = value
            RaisePropertyChanged("MissedTrainingOrder")
        End Set
    End Property
    Public Property HighPercentOfManualFoodInstrumentsOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.HighPercentOfManualFoodInstrumentsOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.HighPercentOfManualFoodInstrumentsOrder = value
            RaisePropertyChanged("HighPercentOfManualFoodInstrumentsOrder")
        End Set
    End Property

    Public Property AssociationsWithKnownViolatorsOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.AssociationsWithKnownViolatorsOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.AssociationsWithKnownViolatorsOrder = value
            RaisePropertyChanged("AssociationsWithKnownViolatorsOrder")
        End Set
    End Property

    Public Property OwnershipsWithKnownViolatorsOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.OwnershipsWithKnownViolatorsOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.OwnershipsWithKnownViolatorsOrder = value
            RaisePropertyChanged("OwnershipsWithKnownViolatorsOrder")
        End Set
    End Property
    Public Property OccurencesWithInsufficientInventoryOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.OccurencesWithInsufficientInventoryOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.OccurencesWithInsufficientInventoryOrder = value
            RaisePropertyChanged("OccurencesWithInsufficientInventoryOrder")
        End Set
    End Property

    ''' <summary>
    ''' The randomly selected column's order. The score shown under it is stripped after a run and
    ''' filled in by OnAssignRandomRisk.
    ''' </summary>
    Public Property RandomlySelectedOrder As Integer
        Get
            Return m_ModelRiskAnalysisSettings.RandomlySelectedOrder
        End Get
        Set(value As Integer)
            m_ModelRiskAnalysisSettings.RandomlySelectedOrder = value
            RaisePropertyChanged("RandomlySelectedOrder")
        End Set
    End Property
#End Region

#Region "Visibility"
    ''' <summary>
    ''' Every *Visible property in this region maps the matching Active flag on
    ''' m_ModelRiskAnalysisSettings to Visible or Collapsed. Collapsed removes the column from
    ''' layout instead of leaving a gap. These properties are read-only and raise no notification of
    ''' their own, so they refresh only through the broad notification after the settings popup
    ''' saves.
    ''' </summary>
    Public ReadOnly Property LowVarianceInPriceVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.LowVarianceInPriceActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    ''' <summary>
    ''' The NTE-named visibility reads the model's LowVarianceComparedToMaxPriceActive flag,
    ''' matching how the order property maps its name.
    ''' </summary>
    Public ReadOnly Property LowVarianceCompareToNTEVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.LowVarianceComparedToMaxPriceActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighPercentAtSamePriceVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighPercentAtSamePriceActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reads HighVarianceInFormulaPriceActive. The matching order property is named
    ''' HighVarianceInOrderPriceOrder.
    ''' </summary>
    Public ReadOnly Property HighVarianceInFormulaPriceVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighVarianceInFormulaPriceActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighAverageInPeerGroupVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighAverageinPeerGroupActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighAverageComparedToMARVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighAverageComparedToMARActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property RedeemedPriceHigherThanListPriceVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.RedeemedPriceHigherThanListPriceActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighPercentOfHighPricedChecksVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighPercentOfHighPricedChecksActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' WIC volume and ratio columns follow. Each is driven only by its own Active flag.
    ''' </summary>
    Public ReadOnly Property HighVolumeOfWICBusinessVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighVolumeOfWICBusinessActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property LowVolumeOfWICBusinessVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.LowVolumeOfWICBusinessActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property VolumeOfWICBusinessVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.VolumeOfWICBusinessActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property InappropriateVolumeChangeVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.InappropriateVolumeChangeActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighIncreaseInVolumeOverTimeVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighIncreaseInVolumeOverTimeActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighPercentOfGeographicAreasWICBusinessVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighPercentOfGeographicAreasWICBusinessActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighWICToTotalSalesRatioVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighWICToTotalSalesRatioActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighWICToSNAPRatioVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighWICToSNAPRatioActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighWICPlusSNAPToTotalSalesRatioVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighWICPlusSNAPToTotalSalesRatioActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' Complaint, service area, redemption, check number and manual food instrument columns follow.
    ''' Each is driven by its own Active flag.
    ''' </summary>
    Public ReadOnly Property MultipleParticipantComplaintsVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.MultipleParticipantComplaintsActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property CountOfSalesOutsideServiceAreaVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.CountOfSalesOutsideServiceAreaActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property TotalSalesOutsideServiceAreaVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.TotalSalesOutsideServiceAreaActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighHealthRiskRedemptionVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighHealthRiskRedemptionActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property ConsecutiveCheckNumbersVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.ConsecutiveCheckNumbersActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighPercentOfManualFoodInstrumentsVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighPercentOfManualFoodInstrumentsActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property ExcessiveNumberOfCheckErrosVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.ExcessiveNumberOfCheckErrosActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' Investigation, violator, inventory, new vendor, random selection, monitoring, sanction,
    ''' shelf price and training columns follow, in that order. Each uses the same
    ''' Active-to-Visibility mapping.
    ''' </summary>
    Public ReadOnly Property RecordedInvestigationsVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.RecordedInvestigationsActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property AssociationsWithKnownViolatorsVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.AssociationsWithKnownViolatorsActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property OwnershipsWithKnownViolatorsVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.OwnershipsWithKnownViolatorsActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property OccurencesWithInsufficientInventoryVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.OccurencesWithInsufficientInventoryActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property NewVendorVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.NewVendorActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property RandomlySelectedVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.RandomlySelectedActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property MonitorVisitIssuesVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.MonitorVisitIssuesActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property VendorWithSanctionsVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.VendorWithSanctionsActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property HighShelfPricesInPeerGroupVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.HighShelfPricesInPeerGroupActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property MissedTrainingVisible As Visibility
        Get
            If m_ModelRiskAnalysisSettings.MissedTrainingActive Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
#End Region

#End Region

#Region "Run Analysis Tab"
    ''' <summary>
    ''' Date.MinValue in the model stands for no date. For example, setting Nothing stores
    ''' Date.MinValue, and reading it back returns Nothing. Any other date round-trips unchanged.
    ''' </summary>
    Public Property StartDate As Date?
        Get
            If m_ModelRiskAnalysis.StartDate = Date.MinValue Then
                Return Nothing
            End If
            Return m_ModelRiskAnalysis.StartDate
        End Get
        Set(value As Date?)
            m_ModelRiskAnalysis.StartDate = If(value.HasValue, value.Value, Date.MinValue)
            ClearValidationErrors("StartDate")
            PageIsDirty = True
            RaisePropertyChanged("StartDate")
        End Set
    End Property
    ''' <summary>
    ''' Same sentinel mapping as StartDate. Validate compares the two, so clearing StartDate
    ''' suppresses the end-before-start check.
    ''' </summary>
    Public Property EndDate As Date?
        Get
            If m_ModelRiskAnalysis.EndDate = Date.MinValue Then
                Return Nothing
            End If
            Return m_ModelRiskAnalysis.EndDate
        End Get
        Set(value As Date?)
            m_ModelRiskAnalysis.EndDate = If(value.HasValue, value.Value, Date.MinValue)
            ClearValidationErrors("EndDate")
            PageIsDirty = True
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    ''' <summary>
    ''' PageIsDirty follows the new collection's contents. Nothing or an empty collection marks the
    ''' page clean, and one or more rows mark it dirty. OnThreadedRun first assigns an empty
    ''' collection, which clears the dirty flag, then assigns the filled one.
    ''' </summary>
    Public Property VendorRiskAnalysisItems As ObservableCollection(Of VendorRiskAnalysisItem)
        Get
            Return m_VendorRiskAnalysisItems
        End Get
        Set(ByVal value As ObservableCollection(Of VendorRiskAnalysisItem))
            m_VendorRiskAnalysisItems = value
            PageIsDirty = (m_VendorRiskAnalysisItems IsNot Nothing AndAlso m_VendorRiskAnalysisItems.Count > 0)
            RaisePropertyChanged("VendorRiskAnalysisItems")
        End Set
    End Property

    Public Property SelectedVendor As VendorRiskAnalysisItem
        Get
            Return m_SelectedVendor
        End Get
        Set(ByVal value As VendorRiskAnalysisItem)
            m_SelectedVendor = value
            RaisePropertyChanged("SelectedVendor")
        End Set
    End Property
    ''' <summary>
    ''' Holds the most recently opened risk settings popup. Assigning it raises notification so the
    ''' view can show the popup.
    ''' </summary>
    Public Property RiskAnalysisSettings As VendorRiskAnalysisSettings
        Get
            Return m_RiskAnalysisSettings
        End Get
        Set(ByVal value As VendorRiskAnalysisSettings)
            m_RiskAnalysisSettings = value
            RaisePropertyChanged("RiskAnalysisSettings")
        End Set
    End Property
    ''' <summary>
    ''' Holds the most recently opened FI settings popup. It is replaced on each open, like
    ''' RiskAnalysisSettings.
    ''' </summary>
    Public Property RiskAnalysisFISettings As VendorRiskAnalysisFISettings
        Get
            Return m_RiskAnalysisFISettings
        End Get
        Set(ByVal value As VendorRiskAnalysisFISettings)
            m_RiskAnalysisFISettings = value
            RaisePropertyChanged("RiskAnalysisFISettings")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other three filter lists, this setter raises notification, because GetPeerGroups
    ''' replaces the list.
    ''' </summary>
    Public Property PeerGroups As List(Of PeerGroupFilterItem)
        Get
            Return m_PeerGroups
        End Get
        Set(value As List(Of PeerGroupFilterItem))
            m_PeerGroups = value
            RaisePropertyChanged("PeerGroups")
        End Set
    End Property

    ''' <summary>
    ''' Pushes the flag into every current item. Items added to PeerGroups later keep their own
    ''' Selected value.
    ''' </summary>
    Public Property AllPeerGroups As Boolean
        Get
            Return m_AllPeerGroups
        End Get
        Set(value As Boolean)
            m_AllPeerGroups = value
            If m_AllPeerGroups Then
                For Each item In PeerGroups
                    item.Selected = True
                Next
            Else
                For Each item In PeerGroups
                    item.Selected = False
                Next
            End If
            RaisePropertyChanged("AllPeerGroups")
        End Set
    End Property

    ''' <summary>
    ''' No notification is raised. GetGeographicAreas fills the existing list rather than replacing
    ''' it.
    ''' </summary>
    Public Property GeographicAreas As List(Of GeographicAreaFilterItem)
        Get
            Return m_GeographicAreas
        End Get
        Set(value As List(Of GeographicAreaFilterItem))
            m_GeographicAreas = value
        End Set
    End Property

    ''' <summary>
    ''' Same master-checkbox behaviour as AllPeerGroups, applied to the geographic area items.
    ''' </summary>
    Public Property AllGeographicAreas As Boolean
        Get
            Return m_AllGeographicAreas
        End Get
        Set(value As Boolean)
            m_AllGeographicAreas = value
            If m_AllGeographicAreas Then
                For Each item In GeographicAreas
                    item.Selected = True
                Next
            Else
                For Each item In GeographicAreas
                    item.Selected = False
                Next
            End If
            RaisePropertyChanged("AllGeographicAreas")
        End Set
    End Property

    Public Property StoreTypes As List(Of StoreTypeFilterItem)
        Get
            Return m_StoreTypes
        End Get
        Set(value As List(Of StoreTypeFilterItem))
            m_StoreTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Same master-checkbox behaviour, applied to the store type items.
    ''' </summary>
    Public Property AllStoreTypes As Boolean
        Get
            Return m_AllStoreTypes
        End Get
        Set(value As Boolean)
            m_AllStoreTypes = value
            If m_AllStoreTypes Then
                For Each item In StoreTypes
                    item.Selected = True
                Next
            Else
                For Each item In StoreTypes
                    item.Selected = False
                Next
            End If
            RaisePropertyChanged("AllStoreTypes")
        End Set
    End Property

    Public Property FormulaSuppliers As List(Of FormulaSupplierFilterItem)
        Get
            Return m_FormulaSuppliers
        End Get
        Set(value As List(Of FormulaSupplierFilterItem))
            m_FormulaSuppliers = value
        End Set
    End Property

    ''' <summary>
    ''' Same master-checkbox behaviour, applied to the formula supplier items.
    ''' </summary>
    Public Property AllFormulaSuppliers As Boolean
        Get
            Return m_AllFormulaSuppliers
        End Get
        Set(value As Boolean)
            m_AllFormulaSuppliers = value
            If m_AllFormulaSuppliers Then
                For Each item In FormulaSuppliers
                    item.Selected = True
                Next
            Else
                For Each item In FormulaSuppliers
                    item.Selected = False
                Next
            End If
            RaisePropertyChanged("AllFormulaSuppliers")
        End Set
    End Property

    Public Property SaveEnabled As Boolean
        Get
            Return m_SaveEnabled
        End Get
        Set(value As Boolean)
            m_SaveEnabled = value
            RaisePropertyChanged("SaveEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Turned on after the first valid run and never turned off here, so the grid stays enabled for
    ''' later runs.
    ''' </summary>
    Public Property DataGridEnabled As Boolean
        Get
            Return m_DataGridEnabled
        End Get
        Set(value As Boolean)
            m_DataGridEnabled = value
            RaisePropertyChanged("DataGridEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Keeps at least one of the tip and calculation views on. For example, with CalcVisible False,
    ''' setting TipVisible to False forces CalcVisible back to True. That nested set has value True,
    ''' so it does not bounce back into this setter.
    ''' </summary>
    Public Property TipVisible As Boolean
        Get
            Return m_TipVisible
        End Get
        Set(value As Boolean)
            m_TipVisible = value
            ' A non-short-circuit And is used, but both operands are plain Booleans, so evaluating
            ' both has no side effect.
            If Not value And CalcVisible = False Then
                CalcVisible = True
            End If
            ResizeColumns()
            RaisePropertyChanged("CalcVisible", "TipVisible")
        End Set
    End Property

    ''' <summary>
    ''' Mirror of TipVisible. Hiding the calculation view while tips are hidden turns tips back on.
    ''' ResizeColumns then runs in both the nested setter and this one, using the final field
    ''' values.
    ''' </summary>
    Public Property CalcVisible As Boolean
        Get
            Return m_CalcVisible
        End Get
        Set(value As Boolean)
            m_CalcVisible = value
            If Not value And TipVisible = False Then
                TipVisible = True
            End If
            ResizeColumns()
            RaisePropertyChanged("TipVisible", "CalcVisible")
        End Set
    End Property

    ''' <summary>
    ''' Changes widths only while the calculation view is hidden: 75 pixels with scores shown, 60
    ''' without.
    ''' </summary>
    Public Property ScoreVisible As Boolean
        Get
            Return m_ScoreVisible
        End Get
        Set(value As Boolean)
            m_ScoreVisible = value
            ResizeColumns()
            RaisePropertyChanged("ScoreVisible")
        End Set
    End Property
    Public Property AnalyseTerminatedVendors As Boolean
        Get
            Return m_AnalyseTerminatedVendors
        End Get
        Set(value As Boolean)
            m_AnalyseTerminatedVendors = value
        End Set
    End Property

#End Region
#Region "Display Column Size"
    ''' <summary>
    ''' The first three sizes stay fixed. ColumnSize, SmallColumnSize and VerySmallColumnSize are
    ''' overwritten by ResizeColumns, which raises their notifications itself because these
    ''' auto-properties raise none.
    ''' </summary>
    Public Property LargestColumnSize As Integer = 375
    Public Property UltraLargeColumnSize As Integer = 350
    Public Property VeryLargeColumnSize As Integer = 300
    Public Property LargeColumnSize As Integer = 250
    Public Property ColumnSize As Integer = 200
    Public Property SmallColumnSize As Integer = 175
    Public Property VerySmallColumnSize As Integer = 150
#End Region
#Region "Constructor"
    ''' <summary>
    ''' The order of steps matters. Settings must load before InitializeAuditDetails reads them.
    ''' m_ModelRiskAnalysis must exist before StartDate and EndDate are assigned, because their
    ''' setters write into it. IsPageLoading stays True for the whole build.
    ''' </summary>
    Public Sub New()
        m_MessageBoxVM = New MessageBoxVM
        Me.MessageBoxVM = m_MessageBoxVM
        HelpLink = Help.Vendor_Risk_Analysis
        IsPageLoading = True

        ' Besides returning the settings model, GetRiskSettings fills every code, name and tooltip
        ' property as a side effect.
        m_ModelRiskAnalysisSettings = GetRiskSettings()
        InitializeAuditDetails()

        m_ModelRiskAnalysis = New Global.Tormevo.Model.VendorRiskAnalysis

        GetPeerGroups()
        GetGeographicAreas()
        GetStoreTypes()
        GetFormulaSuppliers()

        ' Run stays disabled when the FI settings are missing or link no food instrument types.
        ' For example, one linked type is enough to enable it.
        m_ModelRiskAnalysisFISettings = Global.Tormevo.Model.VendorRiskAnalysis.GetCurrentFITypeSettings()
        If m_ModelRiskAnalysisFISettings IsNot Nothing Then
            If m_ModelRiskAnalysisFISettings.VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Count > 0 Then
                m_RunAnalysisEnabled = True
            Else
                m_RunAnalysisEnabled = False
            End If
        Else
            m_RunAnalysisEnabled = False
        End If

        ' Until the first run, the vendor count shows all authorized vendors for the selected
        ' state agency.
        VendorCount = Global.Tormevo.Model.Vendor.GetCountOfAllAuthorizedVendors(AppUser.SelectedStateAgency.ID)

        ' Defaults to the month ending today. DateAdd clamps to the shorter month, so on the 31st
        ' the start date becomes the last day of a 30-day previous month.
        StartDate = DateAdd(DateInterval.Month, -1, Today)
        EndDate = Today.Date

        IsPageLoading = False
    End Sub
#End Region
#Region "Tool Tips"
    ''' <summary>
    ''' Each indicator has a Code, Name and ToolTip string. GetRiskSettings copies all three from
    ''' the settings model and assigns them, so each raises notification. Nothing else on the page
    ''' writes them.
    ''' </summary>
    Private m_LowVarianceInPriceCode As String
    Public Property LowVarianceInPriceCode As String
        Get
            Return m_LowVarianceInPriceCode
        End Get
        Set(value As String)
            m_LowVarianceInPriceCode = value
            RaisePropertyChanged("LowVarianceInPriceCode")
        End Set
    End Property
    Private m_LowVarianceInPriceName As String
    Public Property LowVarianceInPriceName As String
        Get
            Return m_LowVarianceInPriceName
        End Get
        Set(value As String)
            m_LowVarianceInPriceName = value
            RaisePropertyChanged("LowVarianceInPriceName")
        End Set
    End Property
    Private m_LowVarianceInPriceToolTip As String
    Public Property LowVarianceInPriceToolTip As String
        Get
            Return m_LowVarianceInPriceToolTip
        End Get
        Set(value As String)
            m_LowVarianceInPriceToolTip = value
            RaisePropertyChanged("LowVarianceInPriceToolTip")
        End Set
    End Property

    Private m_LowVarianceComparedToMaximumCode As String
    Public Property LowVarianceComparedToMaximumCode As String
        Get
            Return m_LowVarianceComparedToMaximumCode
        End Get
        Set(value As String)
            m_LowVarianceComparedToMaximumCode = value
            RaisePropertyChanged("LowVarianceComparedToMaximumCode")
        End Set
    End Property
    Private m_LowVarianceComparedToMaximumName As String
    Public Property LowVarianceComparedToMaximumName As String
        Get
            Return m_LowVarianceComparedToMaximumName
        End Get
        Set(value As String)
            m_LowVarianceComparedToMaximumName = value
            RaisePropertyChanged("LowVarianceComparedToMaximumName")
        End Set
    End Property
    Private m_LowVarianceComparedToMaximumToolTip As String
    Public Property LowVarianceComparedToMaximumToolTip As String
        Get
            Return m_LowVarianceComparedToMaximumToolTip
        End Get
        Set(value As String)
            m_LowVarianceComparedToMaximumToolTip = value
            RaisePropertyChanged("LowVarianceComparedToMaximumToolTip")
        End Set
    End Property

    Private m_HighPercentAtSamePriceCode As String
    Public Property HighPercentAtSamePriceCode As String
        Get
            Return m_HighPercentAtSamePriceCode
        End Get
        Set(value As String)
            m_HighPercentAtSamePriceCode = value
            RaisePropertyChanged("HighPercentAtSamePriceCode")
        End Set
    End Property
    Private m_HighPercentAtSamePriceName As String
    Public Property HighPercentAtSamePriceName As String
        Get
            Return m_HighPercentAtSamePriceName
        End Get
        Set(value As String)
            m_HighPercentAtSamePriceName = value
            RaisePropertyChanged("HighPercentAtSamePriceName")
        End Set
    End Property
    Private m_HighPercentAtSamePriceToolTip As String
    Public Property HighPercentAtSamePriceToolTip As String
        Get
            Return m_HighPercentAtSamePriceToolTip
        End Get
        Set(value As String)
            m_HighPercentAtSamePriceToolTip = value
            RaisePropertyChanged("HighPercentAtSamePriceToolTip")
        End Set
    End Property

    Private m_HighVarianceInFormulaPriceCode As String
    Public Property HighVarianceInFormulaPriceCode As String
        Get
            Return m_HighVarianceInFormulaPriceCode
        End Get
        Set(value As String)
            m_HighVarianceInFormulaPriceCode = value
            RaisePropertyChanged("HighVarianceInFormulaPriceCode")
        End Set
    End Property
    Private m_HighVarianceInFormulaPriceName As String
    Public Property HighVarianceInFormulaPriceName As String
        Get
            Return m_HighVarianceInFormulaPriceName
        End Get
        Set(value As String)
            m_HighVarianceInFormulaPriceName = value
            RaisePropertyChanged("HighVarianceInFormulaPriceName")
        End Set
    End Property
    Private m_HighVarianceInFormulaPriceToolTip As String
    Public Property HighVarianceInFormulaPriceToolTip As String
        Get
            Return m_HighVarianceInFormulaPriceToolTip
        End Get
        Set(value As String)
            m_HighVarianceInFormulaPriceToolTip = value
            RaisePropertyChanged("HighVarianceInFormulaPriceToolTip")
        End Set
    End Property

    ''' <summary>
    ''' Binding paths use HighAveragePrice here, while the order and visibility members for this
    ''' indicator use HighAverage without Price.
    ''' </summary>
    Private m_HighAveragePriceInPeerGroupCode As String
    Public Property HighAveragePriceInPeerGroupCode As String
        Get
            Return m_HighAveragePriceInPeerGroupCode
        End Get
        Set(value As String)
            m_HighAveragePriceInPeerGroupCode = value
            RaisePropertyChanged("HighAveragePriceInPeerGroupCode")
        End Set
    End Property
    Private m_HighAveragePriceInPeerGroupName As String
    Public Property HighAveragePriceInPeerGroupName As String
        Get
            Return m_HighAveragePriceInPeerGroupName
        End Get
        Set(value As String)
            m_HighAveragePriceInPeerGroupName = value
            RaisePropertyChanged("HighAveragePriceInPeerGroupName")
        End Set
    End Property
    Private m_HighAveragePriceInPeerGroupToolTip As String
    Public Property HighAveragePriceInPeerGroupToolTip As String
        Get
            Return m_HighAveragePriceInPeerGroupToolTip
        End Get
        Set(value As String)
            m_HighAveragePriceInPeerGroupToolTip = value
            RaisePropertyChanged("HighAveragePriceInPeerGroupToolTip")
        End Set
    End Property

    Private m_HighAveragePriceComparedToMARCode As String
    Public Property HighAveragePriceComparedToMARCode As String
        Get
            Return m_HighAveragePriceComparedToMARCode
        End Get
        Set(value As String)
            m_HighAveragePriceComparedToMARCode = value
            RaisePropertyChanged("HighAveragePriceComparedToMARCode")
        End Set
    End Property
    Private m_HighAveragePriceComparedToMARName As String
    Public Property HighAveragePriceComparedToMARName As String
        Get
            Return m_HighAveragePriceComparedToMARName
        End Get
        Set(value As String)
            m_HighAveragePriceComparedToMARName = value
            RaisePropertyChanged("HighAveragePriceComparedToMARName")
        End Set
    End Property
    Private m_HighAveragePriceComparedToMARToolTip As String
    Public Property HighAveragePriceComparedToMARToolTip As String
        Get
            Return m_HighAveragePriceComparedToMARToolTip
        End Get
        Set(value As String)
            m_HighAveragePriceComparedToMARToolTip = value
            RaisePropertyChanged("HighAveragePriceComparedToMARToolTip")
        End Set
    End Property

    Private m_RedeemedPriceHigherThanListPriceCode As String
    Public Property RedeemedPriceHigherThanListPriceCode As String
        Get
            Return m_RedeemedPriceHigherThanListPriceCode
        End Get
        Set(value As String)
            m_RedeemedPriceHigherThanListPriceCode = value
            RaisePropertyChanged("RedeemedPriceHigherThanListPriceCode")
        End Set
    End Property
    Private m_RedeemedPriceHigherThanListPriceName As String
    Public Property RedeemedPriceHigherThanListPriceName As String
        Get
            Return m_RedeemedPriceHigherThanListPriceName
        End Get
        Set(value As String)
            m_RedeemedPriceHigherThanListPriceName = value
            RaisePropertyChanged("RedeemedPriceHigherThanListPriceName")
        End Set
    End Property
    Private m_RedeemedPriceHigherThanListPriceToolTip As String
    Public Property RedeemedPriceHigherThanListPriceToolTip As String
        Get
            Return m_RedeemedPriceHigherThanListPriceToolTip
        End Get
        Set(value As String)
            m_RedeemedPriceHigherThanListPriceToolTip = value
            RaisePropertyChanged("RedeemedPriceHigherThanListPriceToolTip")
        End Set
    End Property

    Private m_HighPercentOfHighPricedchecksCode As String
    Public Property HighPercentOfHighPricedchecksCode As String
        Get
            Return m_HighPercentOfHighPricedchecksCode
        End Get
        Set(value As String)
            m_HighPercentOfHighPricedchecksCode = value
            RaisePropertyChanged("HighPercentOfHighPricedchecksCode")
        End Set
    End Property
    Private m_HighPercentOfHighPricedchecksName As String
    Public Property HighPercentOfHighPricedchecksName As String
        Get
            Return m_HighPercentOfHighPricedchecksName
        End Get
        Set(value As String)
            m_HighPercentOfHighPricedchecksName = value
            RaisePropertyChanged("HighPercentOfHighPricedchecksName")
        End Set
    End Property
    Private m_HighPercentOfHighPricedchecksToolTip As String
    Public Property HighPercentOfHighPricedchecksToolTip As String
        Get
            Return m_HighPercentOfHighPricedchecksToolTip
        End Get
        Set(value As String)
            m_HighPercentOfHighPricedchecksToolTip = value
            RaisePropertyChanged("HighPercentOfHighPricedchecksToolTip")
        End Set
    End Property

    Private m_HighVolumeOfWICBusinessCode As String
    Public Property HighVolumeOfWICBusinessCode As String
        Get
            Return m_HighVolumeOfWICBusinessCode
        End Get
        Set(value As String)
            m_HighVolumeOfWICBusinessCode = value
            RaisePropertyChanged("HighVolumeOfWICBusinessCode")
        End Set
    End Property
    Private m_HighVolumeOfWICBusinessName As String
    Public Property HighVolumeOfWICBusinessName As String
        Get
            Return m_HighVolumeOfWICBusinessName
        End Get
        Set(value As String)
            m_HighVolumeOfWICBusinessName = value
            RaisePropertyChanged("HighVolumeOfWICBusinessName")
        End Set
    End Property
    Private m_HighVolumeOfWICBusinessToolTip As String
    Public Property HighVolumeOfWICBusinessToolTip As String
        Get
            Return m_HighVolumeOfWICBusinessToolTip
        End Get
        Set(value As String)
            m_HighVolumeOfWICBusinessToolTip = value
            RaisePropertyChanged("HighVolumeOfWICBusinessToolTip")
        End Set
    End Property

    Private m_LowVolumeOfWICBusinessCode As String
    Public Property LowVolumeOfWICBusinessCode As String
        Get
            Return m_LowVolumeOfWICBusinessCode
        End Get
        Set(value As String)
            m_LowVolumeOfWICBusinessCode = value
            RaisePropertyChanged("LowVolumeOfWICBusinessCode")
        End Set
    End Property
    Private m_LowVolumeOfWICBusinessName As String
    Public Property LowVolumeOfWICBusinessName As String
        Get
            Return m_LowVolumeOfWICBusinessName
        End Get
        Set(value As String)
            m_LowVolumeOfWICBusinessName = value
            RaisePropertyChanged("LowVolumeOfWICBusinessName")
        End Set
    End Property
    Private m_LowVolumeOfWICBusinessToolTip As String
    Public Property LowVolumeOfWICBusinessToolTip As String
        Get
            Return m_LowVolumeOfWICBusinessToolTip
        End Get
        Set(value As String)
            m_LowVolumeOfWICBusinessToolTip = value
            RaisePropertyChanged("LowVolumeOfWICBusinessToolTip")
        End Set
    End Property

    Private m_VolumeOfWICBusinessCode As String
    Public Property VolumeOfWICBusinessCode As String
        Get
            Return m_VolumeOfWICBusinessCode
        End Get
        Set(value As String)
            m_VolumeOfWICBusinessCode = value
            RaisePropertyChanged("VolumeOfWICBusinessCode")
        End Set
    End Property
    Private m_VolumeOfWICBusinessName As String
    Public Property VolumeOfWICBusinessName As String
        Get
            Return m_VolumeOfWICBusinessName
        End Get
        Set(value As String)
            m_VolumeOfWICBusinessName = value
            RaisePropertyChanged("VolumeOfWICBusinessName")
        End Set
    End Property
    Private m_VolumeOfWICBusinessToolTip As String
    Public Property VolumeOfWICBusinessToolTip As String
        Get
            Return m_VolumeOfWICBusinessToolTip
        End Get
        Set(value As String)
            m_VolumeOfWICBusinessToolTip = value
            RaisePropertyChanged("VolumeOfWICBusinessToolTip")
        End Set
    End Property

    ''' <summary>
    ''' This spelling, Inappropiate, is the one the settings model and bindings use. The order and
    ''' visibility members spell it Inappropriate.
    ''' </summary>
    Private m_InappropiateVolumeChangeCode As String
    Public Property InappropiateVolumeChangeCode As String
        Get
            Return m_InappropiateVolumeChangeCode
        End Get
        Set(value As String)
            m_InappropiateVolumeChangeCode = value
            RaisePropertyChanged("InappropiateVolumeChangeCode")
        End Set
    End Property
    Private m_InappropiateVolumeChangeName As String
    Public Property InappropiateVolumeChangeName As String
        Get
            Return m_InappropiateVolumeChangeName
        End Get
        Set(value As String)
            m_InappropiateVolumeChangeName = value
            RaisePropertyChanged("InappropiateVolumeChangeName")
        End Set
    End Property
    Private m_InappropiateVolumeChangeToolTip As String
    Public Property InappropiateVolumeChangeToolTip As String
        Get
            Return m_InappropiateVolumeChangeToolTip
        End Get
        Set(value As String)
            m_InappropiateVolumeChangeToolTip = value
            RaisePropertyChanged("InappropiateVolumeChangeToolTip")
        End Set
    End Property

    Private m_HighIncreaseInVolumeOverTimeCode As String
    Public Property HighIncreaseInVolumeOverTimeCode As String
        Get
            Return m_HighIncreaseInVolumeOverTimeCode
        End Get
        Set(value As String)
            m_HighIncreaseInVolumeOverTimeCode = value
            RaisePropertyChanged("HighIncreaseInVolumeOverTimeCode")
        End Set
    End Property
    Private m_HighIncreaseInVolumeOverTimeName As String
    Public Property HighIncreaseInVolumeOverTimeName As String
        Get
            Return m_HighIncreaseInVolumeOverTimeName
        End Get
        Set(value As String)
            m_HighIncreaseInVolumeOverTimeName = value
            RaisePropertyChanged("HighIncreaseInVolumeOverTimeName")
        End Set
    End Property
    Private m_HighIncreaseInVolumeOverTimeToolTip As String
    Public Property HighIncreaseInVolumeOverTimeToolTip As String
        Get
            Return m_HighIncreaseInVolumeOverTimeToolTip
        End Get
        Set(value As String)
            m_HighIncreaseInVolumeOverTimeToolTip = value
            RaisePropertyChanged("HighIncreaseInVolumeOverTimeToolTip")
        End Set
    End Property

    Private m_HighPercentOfGeographicAreaWICBusinessCode As String
    Public Property HighPercentOfGeographicAreaWICBusinessCode As String
        Get
            Return m_HighPercentOfGeographicAreaWICBusinessCode
        End Get
        Set(value As String)
            m_HighPercentOfGeographicAreaWICBusinessCode = value
            RaisePropertyChanged("HighPercentOfGeographicAreaWICBusinessCode")
        End Set
    End Property
    Private m_HighPercentOfGeographicAreaWICBusinessName As String
    Public Property HighPercentOfGeographicAreaWICBusinessName As String
        Get
            Return m_HighPercentOfGeographicAreaWICBusinessName
        End Get
        Set(value As String)
            m_HighPercentOfGeographicAreaWICBusinessName = value
            RaisePropertyChanged("HighPercentOfGeographicAreaWICBusinessName")
        End Set
    End Property
    Private m_HighPercentOfGeographicAreaWICBusinessToolTip As String
    Public Property HighPercentOfGeographicAreaWICBusinessToolTip As String
        Get
            Return m_HighPercentOfGeographicAreaWICBusinessToolTip
        End Get
        Set(value As String)
            m_HighPercentOfGeographicAreaWICBusinessToolTip = value
            RaisePropertyChanged("HighPercentOfGeographicAreaWICBusinessToolTip")
        End Set
    End Property

    Private m_HighWICToTotalSalesRatioCode As String
    Public Property HighWICToTotalSalesRatioCode As String
        Get
            Return m_HighWICToTotalSalesRatioCode
        End Get
        Set(value As String)
            m_HighWICToTotalSalesRatioCode = value
            RaisePropertyChanged("HighWICToTotalSalesRatioCode")
        End Set
    End Property
    Private m_HighWICToTotalSalesRatioName As String
    Public Property HighWICToTotalSalesRatioName As String
        Get
            Return m_HighWICToTotalSalesRatioName
        End Get
        Set(value As String)
            m_HighWICToTotalSalesRatioName = value
            RaisePropertyChanged("HighWICToTotalSalesRatioName")
        End Set
    End Property
    Private m_HighWICToTotalSalesRatioToolTip As String
    Public Property HighWICToTotalSalesRatioToolTip As String
        Get
            Return m_HighWICToTotalSalesRatioToolTip
        End Get
        Set(value As String)
            m_HighWICToTotalSalesRatioToolTip = value
            RaisePropertyChanged("HighWICToTotalSalesRatioToolTip")
        End Set
    End Property

    Private m_HighWICToSNAPRatioCode As String
    Public Property HighWICToSNAPRatioCode As String
        Get
            Return m_HighWICToSNAPRatioCode
        End Get
        Set(value As String)
            m_HighWICToSNAPRatioCode = value
            RaisePropertyChanged("HighWICToSNAPRatioCode")
        End Set
    End Property
    Private m_HighWICToSNAPRatioName As String
    Public Property HighWICToSNAPRatioName As String
        Get
            Return m_HighWICToSNAPRatioName
        End Get
        Set(value As String)
            m_HighWICToSNAPRatioName = value
            RaisePropertyChanged("HighWICToSNAPRatioName")
        End Set
    End Property
    Private m_HighWICToSNAPRatioToolTip As String
    Public Property HighWICToSNAPRatioToolTip As String
        Get
            Return m_HighWICToSNAPRatioToolTip
        End Get
        Set(value As String)
            m_HighWICToSNAPRatioToolTip = value
            RaisePropertyChanged("HighWICToSNAPRatioToolTip")
        End Set
    End Property

    Private m_HighWICPlusSNAPToTotalSalesRatioCode As String
    Public Property HighWICPlusSNAPToTotalSalesRatioCode As String
        Get
            Return m_HighWICPlusSNAPToTotalSalesRatioCode
        End Get
        Set(value As String)
            m_HighWICPlusSNAPToTotalSalesRatioCode = value
            RaisePropertyChanged("HighWICPlusSNAPToTotalSalesRatioCode")
        End Set
    End Property
    Private m_HighWICPlusSNAPToTotalSalesRatioName As String
    Public Property HighWICPlusSNAPToTotalSalesRatioName As String
        Get
            Return m_HighWICPlusSNAPToTotalSalesRatioName
        End Get
        Set(value As String)
            m_HighWICPlusSNAPToTotalSalesRatioName = value
            RaisePropertyChanged("HighWICPlusSNAPToTotalSalesRatioName")
        End Set
    End Property
    Private m_HighWICPlusSNAPToTotalSalesRatioToolTip As String
    Public Property HighWICPlusSNAPToTotalSalesRatioToolTip As String
        Get
            Return m_HighWICPlusSNAPToTotalSalesRatioToolTip
        End Get
        Set(value As String)
            m_HighWICPlusSNAPToTotalSalesRatioToolTip = value
            RaisePropertyChanged("HighWICPlusSNAPToTotalSalesRatioToolTip")
        End Set
    End Property

    Private m_MultipleParticipantComplaintsCode As String
    Public Property MultipleParticipantComplaintsCode As String
        Get
            Return m_MultipleParticipantComplaintsCode
        End Get
        Set(value As String)
            m_MultipleParticipantComplaintsCode = value
            RaisePropertyChanged("MultipleParticipantComplaintsCode")
        End Set
    End Property
    Private m_MultipleParticipantComplaintsName As String
    Public Property MultipleParticipantComplaintsName As String
        Get
            Return m_MultipleParticipantComplaintsName
        End Get
        Set(value As String)
            m_MultipleParticipantComplaintsName = value
            RaisePropertyChanged("MultipleParticipantComplaintsName")
        End Set
    End Property
    Private m_MultipleParticipantComplaintsToolTip As String
    Public Property MultipleParticipantComplaintsToolTip As String
        Get
            Return m_MultipleParticipantComplaintsToolTip
        End Get
        Set(value As String)
            m_MultipleParticipantComplaintsToolTip = value
            RaisePropertyChanged("MultipleParticipantComplaintsToolTip")
        End Set
    End Property

    Private m_CountOfSalesOutsideServiceAreaCode As String
    Public Property CountOfSalesOutsideServiceAreaCode As String
        Get
            Return m_CountOfSalesOutsideServiceAreaCode
        End Get
        Set(value As String)
            m_CountOfSalesOutsideServiceAreaCode = value
            RaisePropertyChanged("CountOfSalesOutsideServiceAreaCode")
        End Set
    End Property
    Private m_CountOfSalesOutsideServiceAreaName As String
    Public Property CountOfSalesOutsideServiceAreaName As String
        Get
            Return m_CountOfSalesOutsideServiceAreaName
        End Get
        Set(value As String)
            m_CountOfSalesOutsideServiceAreaName = value
            RaisePropertyChanged("CountOfSalesOutsideServiceAreaName")
        End Set
    End Property
    Private m_CountOfSalesOutsideServiceAreaToolTip As String
    Public Property CountOfSalesOutsideServiceAreaToolTip As String
        Get
            Return m_CountOfSalesOutsideServiceAreaToolTip
        End Get
        Set(value As String)
            m_CountOfSalesOutsideServiceAreaToolTip = value
            RaisePropertyChanged("CountOfSalesOutsideServiceAreaToolTip")
        End Set
    End Property

    Private m_TotalSalesOutsideServiceAreaCode As String
    Public Property TotalSalesOutsideServiceAreaCode As String
        Get
            Return m_TotalSalesOutsideServiceAreaCode
        End Get
        Set(value As String)
            m_TotalSalesOutsideServiceAreaCode = value
            RaisePropertyChanged("TotalSalesOutsideServiceAreaCode")
        End Set
    End Property
    Private m_TotalSalesOutsideServiceAreaName As String
    Public Property TotalSalesOutsideServiceAreaName As String
        Get
            Return m_TotalSalesOutsideServiceAreaName
        End Get
        Set(value As String)
            m_TotalSalesOutsideServiceAreaName = value
            RaisePropertyChanged("TotalSalesOutsideServiceAreaName")
        End Set
    End Property
    Private m_TotalSalesOutsideServiceAreaToolTip As String
    Public Property TotalSalesOutsideServiceAreaToolTip As String
        Get
            Return m_TotalSalesOutsideServiceAreaToolTip
        End Get
        Set(value As String)
            m_TotalSalesOutsideServiceAreaToolTip = value
            RaisePropertyChanged("TotalSalesOutsideServiceAreaToolTip")
        End Set
    End Property

    Private m_HighHealthRiskRedemptionCode As String
    Public Property HighHealthRiskRedemptionCode As String
        Get
            Return m_HighHealthRiskRedemptionCode
        End Get
        Set(value As String)
            m_HighHealthRiskRedemptionCode = value
            RaisePropertyChanged("HighHealthRiskRedemptionCode")
        End Set
    End Property
    Private m_HighHealthRiskRedemptionName As String
    Public Property HighHealthRiskRedemptionName As String
        Get
            Return m_HighHealthRiskRedemptionName
        End Get
        Set(value As String)
            m_HighHealthRiskRedemptionName = value
            RaisePropertyChanged("HighHealthRiskRedemptionName")
        End Set
    End Property
    Private m_HighHealthRiskRedemptionToolTip As String
    Public Property HighHealthRiskRedemptionToolTip As String
        Get
            Return m_HighHealthRiskRedemptionToolTip
        End Get
        Set(value As String)
            m_HighHealthRiskRedemptionToolTip = value
            RaisePropertyChanged("HighHealthRiskRedemptionToolTip")
        End Set
    End Property

    Private m_ConsecutiveCheckNumbersCode As String
    Public Property ConsecutiveCheckNumbersCode As String
        Get
            Return m_ConsecutiveCheckNumbersCode
        End Get
        Set(value As String)
            m_ConsecutiveCheckNumbersCode = value
            RaisePropertyChanged("ConsecutiveCheckNumbersCode")
        End Set
    End Property
    Private m_ConsecutiveCheckNumbersName As String
    Public Property ConsecutiveCheckNumbersName As String
        Get
            Return m_ConsecutiveCheckNumbersName
        End Get
        Set(value As String)
            m_ConsecutiveCheckNumbersName = value
            RaisePropertyChanged("ConsecutiveCheckNumbersName")
        End Set
    End Property
    Private m_ConsecutiveCheckNumbersToolTip As String
    Public Property ConsecutiveCheckNumbersToolTip As String
        Get
            Return m_ConsecutiveCheckNumbersToolTip
        End Get
        Set(value As String)
            m_ConsecutiveCheckNumbersToolTip = value
            RaisePropertyChanged("ConsecutiveCheckNumbersToolTip")
        End Set
    End Property

    Private m_HighPercentOfManualFoodInstrumentsCode As String
    Public Property HighPercentOfManualFoodInstrumentsCode As String
        Get
            Return m_HighPercentOfManualFoodInstrumentsCode
        End Get
        Set(value As String)
            m_HighPercentOfManualFoodInstrumentsCode = value
            RaisePropertyChanged("HighPercentOfManualFoodInstrumentsCode")
        End Set
    End Property
    Private m_HighPercentOfManualFoodInstrumentsName As String
    Public Property HighPercentOfManualFoodInstrumentsName As String
        Get
            Return m_HighPercentOfManualFoodInstrumentsName
        End Get
        Set(value As String)
            m_HighPercentOfManualFoodInstrumentsName = value
            RaisePropertyChanged("HighPercentOfManualFoodInstrumentsName")
        End Set
    End Property
    Private m_HighPercentOfManualFoodInstrumentsToolTip As String
    Public Property HighPercentOfManualFoodInstrumentsToolTip As String
        Get
            Return m_HighPercentOfManualFoodInstrumentsToolTip
        End Get
        Set(value As String)
            m_HighPercentOfManualFoodInstrumentsToolTip = value
            RaisePropertyChanged("HighPercentOfManualFoodInstrumentsToolTip")
        End Set
    End Property

    ''' <summary>
    ''' Spelled Errors here, while the order and visibility members use ExcessiveNumberOfCheckErros,
    ''' matching the model's fields.
    ''' </summary>
    Private m_ExcessiveNumberOfCheckErrorsCode As String
    Public Property ExcessiveNumberOfCheckErrorsCode As String
        Get
            Return m_ExcessiveNumberOfCheckErrorsCode
        End Get
        Set(value As String)
            m_ExcessiveNumberOfCheckErrorsCode = value
            RaisePropertyChanged("ExcessiveNumberOfCheckErrorsCode")
        End Set
    End Property
    Private m_ExcessiveNumberOfCheckErrorsName As String
    Public Property ExcessiveNumberOfCheckErrorsName As String
        Get
            Return m_ExcessiveNumberOfCheckErrorsName
        End Get
        Set(value As String)
            m_ExcessiveNumberOfCheckErrorsName = value
            RaisePropertyChanged("ExcessiveNumberOfCheckErrorsName")
        End Set
    End Property
    Private m_ExcessiveNumberOfCheckErrorsToolTip As String
    Public Property ExcessiveNumberOfCheckErrorsToolTip As String
        Get
            Return m_ExcessiveNumberOfCheckErrorsToolTip
        End Get
        Set(value As String)
            m_ExcessiveNumberOfCheckErrorsToolTip = value
            RaisePropertyChanged("ExcessiveNumberOfCheckErrorsToolTip")
        End Set
    End Property

    Private m_VendorWithSanctionsCode As String
    Public Property VendorWithSanctionsCode As String
        Get
            Return m_VendorWithSanctionsCode
        End Get
        Set(value As String)
            m_VendorWithSanctionsCode = value
            RaisePropertyChanged("VendorWithSanctionsCode")
        End Set
    End Property
    Private m_VendorWithSanctionsName As String
    Public Property VendorWithSanctionsName As String
        Get
            Return m_VendorWithSanctionsName
        End Get
        Set(value As String)
            m_VendorWithSanctionsName = value
            RaisePropertyChanged("VendorWithSanctionsName")
        End Set
    End Property
    Private m_VendorWithSanctionsToolTip As String
    Public Property VendorWithSanctionsToolTip As String
        Get
            Return m_VendorWithSanctionsToolTip
        End Get
        Set(value As String)
            m_VendorWithSanctionsToolTip = value
            RaisePropertyChanged("VendorWithSanctionsToolTip")
        End Set
    End Property

    Private m_RecordedInvestigationsCode As String
    Public Property RecordedInvestigationsCode As String
        Get
            Return m_RecordedInvestigationsCode
        End Get
        Set(value As String)
            m_RecordedInvestigationsCode = value
            RaisePropertyChanged("RecordedInvestigationsCode")
        End Set
    End Property
    Private m_RecordedInvestigationsName As String
    Public Property RecordedInvestigationsName As String
        Get
            Return m_RecordedInvestigationsName
        End Get
        Set(value As String)
            m_RecordedInvestigationsName = value
            RaisePropertyChanged("RecordedInvestigationsName")
        End Set
    End Property
    Private m_RecordedInvestigationsToolTip As String
    Public Property RecordedInvestigationsToolTip As String
        Get
            Return m_RecordedInvestigationsToolTip
        End Get
        Set(value As String)
            m_RecordedInvestigationsToolTip = value
            RaisePropertyChanged("RecordedInvestigationsToolTip")
        End Set
    End Property

    Private m_AssociationsWithKnownViolatorsCode As String
    Public Property AssociationsWithKnownViolatorsCode As String
        Get
            Return m_AssociationsWithKnownViolatorsCode
        End Get
        Set(value As String)
            m_AssociationsWithKnownViolatorsCode = value
            RaisePropertyChanged("AssociationsWithKnownViolatorsCode")
        End Set
    End Property
    Private m_AssociationsWithKnownViolatorsName As String
    Public Property AssociationsWithKnownViolatorsName As String
        Get
            Return m_AssociationsWithKnownViolatorsName
        End Get
        Set(value As String)
            m_AssociationsWithKnownViolatorsName = value
            RaisePropertyChanged("AssociationsWithKnownViolatorsName")
        End Set
    End Property
    Private m_AssociationsWithKnownViolatorsToolTip As String
    Public Property AssociationsWithKnownViolatorsToolTip As String
        Get
            Return m_AssociationsWithKnownViolatorsToolTip
        End Get
        Set(value As String)
            m_AssociationsWithKnownViolatorsToolTip = value
            RaisePropertyChanged("AssociationsWithKnownViolatorsToolTip")
        End Set
    End Property

    Private m_OwnershipsWithKnownViolatorsCode As String
    Public Property OwnershipsWithKnownViolatorsCode As String
        Get
            Return m_OwnershipsWithKnownViolatorsCode
        End Get
        Set(value As String)
            m_OwnershipsWithKnownViolatorsCode = value
            RaisePropertyChanged("OwnershipsWithKnownViolatorsCode")
        End Set
    End Property
    Private m_OwnershipsWithKnownViolatorsName As String
    Public Property OwnershipsWithKnownViolatorsName As String
        Get
            Return m_OwnershipsWithKnownViolatorsName
        End Get
        Set(value As String)
            m_OwnershipsWithKnownViolatorsName = value
            RaisePropertyChanged("OwnershipsWithKnownViolatorsName")
        End Set
    End Property
    Private m_OwnershipsWithKnownViolatorsToolTip As String
    Public Property OwnershipsWithKnownViolatorsToolTip As String
        Get
            Return m_OwnershipsWithKnownViolatorsToolTip
        End Get
        Set(value As String)
            m_OwnershipsWithKnownViolatorsToolTip = value
            RaisePropertyChanged("OwnershipsWithKnownViolatorsToolTip")
        End Set
    End Property

    Private m_OccurencesWithInsufficientInventoryCode As String
    Public Property OccurencesWithInsufficientInventoryCode As String
        Get
            Return m_OccurencesWithInsufficientInventoryCode
        End Get
        Set(value As String)
            m_OccurencesWithInsufficientInventoryCode = value
            RaisePropertyChanged("OccurencesWithInsufficientInventoryCode")
        End Set
    End Property
    Private m_OccurencesWithInsufficientInventoryName As String
    Public Property OccurencesWithInsufficientInventoryName As String
        Get
            Return m_OccurencesWithInsufficientInventoryName
        End Get
        Set(value As String)
            m_OccurencesWithInsufficientInventoryName = value
            RaisePropertyChanged("OccurencesWithInsufficientInventoryName")
        End Set
    End Property
    Private m_OccurencesWithInsufficientInventoryToolTip As String
    Public Property OccurencesWithInsufficientInventoryToolTip As String
        Get
            Return m_OccurencesWithInsufficientInventoryToolTip
        End Get
        Set(value As String)
            m_OccurencesWithInsufficientInventoryToolTip = value
            RaisePropertyChanged("OccurencesWithInsufficientInventoryToolTip")
        End Set
    End Property

    Private m_NewVendorCode As String
    Public Property NewVendorCode As String
        Get
            Return m_NewVendorCode
        End Get
        Set(value As String)
            m_NewVendorCode = value
            RaisePropertyChanged("NewVendorCode")
        End Set
    End Property
    Private m_NewVendorName As String
    Public Property NewVendorName As String
        Get
            Return m_NewVendorName
        End Get
        Set(value As String)
            m_NewVendorName = value
            RaisePropertyChanged("NewVendorName")
        End Set
    End Property
    Private m_NewVendorToolTip As String
    Public Property NewVendorToolTip As String
        Get
            Return m_NewVendorToolTip
        End Get
        Set(value As String)
            m_NewVendorToolTip = value
            RaisePropertyChanged("NewVendorToolTip")
        End Set
    End Property

    Private m_RandomlySelectedCode As String
    Public Property RandomlySelectedCode As String
        Get
            Return m_RandomlySelectedCode
        End Get
        Set(value As String)
            m_RandomlySelectedCode = value
            RaisePropertyChanged("RandomlySelectedCode")
        End Set
    End Property
    Private m_RandomlySelectedName As String
    Public Property RandomlySelectedName As String
        Get
            Return m_RandomlySelectedName
        End Get
        Set(value As String)
            m_RandomlySelectedName = value
            RaisePropertyChanged("RandomlySelectedName")
        End Set
    End Property
    Private m_RandomlySelectedToolTip As String
    Public Property RandomlySelectedToolTip As String
        Get
            Return m_RandomlySelectedToolTip
        End Get
        Set(value As String)
            m_RandomlySelectedToolTip = value
            RaisePropertyChanged("RandomlySelectedToolTip")
        End Set
    End Property

    ''' <summary>
    ''' Named MonitoringVisitIssues here, while the order and visibility members use
    ''' MonitorVisitIssues.
    ''' </summary>
    Private m_MonitoringVisitIssuesCode As String
    Public Property MonitoringVisitIssuesCode As String
        Get
            Return m_MonitoringVisitIssuesCode
        End Get
        Set(value As String)
            m_MonitoringVisitIssuesCode = value
            RaisePropertyChanged("MonitoringVisitIssuesCode")
        End Set
    End Property
    Private m_MonitoringVisitIssuesName As String
    Public Property MonitoringVisitIssuesName As String
        Get
            Return m_MonitoringVisitIssuesName
        End Get
        Set(value As String)
            m_MonitoringVisitIssuesName = value
            RaisePropertyChanged("MonitoringVisitIssuesName")
        End Set
    End Property
    Private m_MonitoringVisitIssuesToolTip As String
    Public Property MonitoringVisitIssuesToolTip As String
        Get
            Return m_MonitoringVisitIssuesToolTip
        End Get
        Set(value As String)
            m_MonitoringVisitIssuesToolTip = value
            RaisePropertyChanged("MonitoringVisitIssuesToolTip")
        End Set
    End Property

    Private m_HighShelfPricesInPeerGroupCode As String
    Public Property HighShelfPricesInPeerGroupCode As String
        Get
            Return m_HighShelfPricesInPeerGroupCode
        End Get
        Set(value As String)
            m_HighShelfPricesInPeerGroupCode = value
            RaisePropertyChanged("HighShelfPricesInPeerGroupCode")
        End Set
    End Property
    Private m_HighShelfPricesInPeerGroupName As String
    Public Property HighShelfPricesInPeerGroupName As String
        Get
            Return m_HighShelfPricesInPeerGroupName
        End Get
        Set(value As String)
            m_HighShelfPricesInPeerGroupName = value
            RaisePropertyChanged("HighShelfPricesInPeerGroupName")
        End Set
    End Property
    Private m_HighShelfPricesInPeerGroupToolTip As String
    Public Property HighShelfPricesInPeerGroupToolTip As String
        Get
            Return m_HighShelfPricesInPeerGroupToolTip
        End Get
        Set(value As String)
            m_HighShelfPricesInPeerGroupToolTip = value
            RaisePropertyChanged("HighShelfPricesInPeerGroupToolTip")
        End Set
    End Property

    Private m_MissedTrainingCode As String
    Public Property MissedTrainingCode As String
        Get
            Return m_MissedTrainingCode
        End Get
        Set(value As String)
            m_MissedTrainingCode = value
            RaisePropertyChanged("MissedTrainingCode")
        End Set
    End Property
    Private m_MissedTrainingName As String
    Public Property MissedTrainingName As String
        Get
            Return m_MissedTrainingName
        End Get
        Set(value As String)
            m_MissedTrainingName = value
            RaisePropertyChanged("MissedTrainingName")
        End Set
    End Property
    Private m_MissedTrainingToolTip As String
    Public Property MissedTrainingToolTip As String
        Get
            Return m_MissedTrainingToolTip
        End Get
        Set(value As String)
            m_MissedTrainingToolTip = value
            RaisePropertyChanged("MissedTrainingToolTip")
        End Set
    End Property

    ''' <summary>
    ''' The total indicator has a code, name and tooltip and a TotalRiskOrder column position, but
    ''' no Active flag or visibility property on this page.
    ''' </summary>
    Private m_TotalHighRiskAssessmentCode As String
    Public Property TotalHighRiskAssessmentCode As String
        Get
            Return m_TotalHighRiskAssessmentCode
        End Get
        Set(value As String)
            m_TotalHighRiskAssessmentCode = value
            RaisePropertyChanged("TotalHighRiskAssessmentCode")
        End Set
    End Property
    Private m_TotalHighRiskAssessmentName As String
    Public Property TotalHighRiskAssessmentName As String
        Get
            Return m_TotalHighRiskAssessmentName
        End Get
        Set(value As String)
            m_TotalHighRiskAssessmentName = value
            RaisePropertyChanged("TotalHighRiskAssessmentName")
        End Set
    End Property
    Private m_TotalHighRiskAssessmentToolTip As String
    Public Property TotalHighRiskAssessmentToolTip As String
        Get
            Return m_TotalHighRiskAssessmentToolTip
        End Get
        Set(value As String)
            m_TotalHighRiskAssessmentToolTip = value
            RaisePropertyChanged("TotalHighRiskAssessmentToolTip")
        End Set
    End Property
#End Region

#Region "Commands for public methods"
    ''' <summary>
    ''' A new RelayCommand is built on every read of this property. Its can-execute test asks
    ''' SecurityManager for the maintain-settings permission, passing True as the second argument.
    ''' </summary>
    Public ReadOnly Property RiskSettingsPopup() As ICommand
        Get
            Return New RelayCommand(AddressOf OnRiskSettingsPopup, Function(obj) SecurityManager.HasAccess(AppPermission.SystemSettings_RevSettings_RevVendorRishAnalysis_MaintainVendorRiskAnalysis, True))
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as RiskSettingsPopup, but guarded by the permission for selecting analysis
    ''' criteria.
    ''' </summary>
    Public ReadOnly Property FISettingsPopup() As ICommand
        Get
            Return New RelayCommand(AddressOf OnFISettingsPopup, Function(obj) SecurityManager.HasAccess(AppPermission.SystemSettings_RevSettings_RevVendorRishAnalysis_SelectVendorRiskAnalysisCriteria, True))
        End Get
    End Property

    ''' <summary>
    ''' RunAnalysis and Refresh are two bindings to the same handler and guard. Both start a fresh
    ''' run.
    ''' </summary>
    Public ReadOnly Property RunAnalysis() As ICommand
        Get
            Return New RelayCommand(AddressOf OnRunAnalysis, AddressOf CanRunAnalysis)
        End Get
    End Property
    ''' <summary>
    ''' Checks only that both settings models are loaded. The RunAnalysisEnabled flag is exposed
    ''' separately to the view and is not read here.
    ''' </summary>
    Private Function CanRunAnalysis(param As Object) As Boolean
        Return ModelRiskAnalysisSettings IsNot Nothing AndAlso m_ModelRiskAnalysisFISettings IsNot Nothing
    End Function
    Public ReadOnly Property Refresh() As ICommand
        Get
            Return New RelayCommand(AddressOf OnRunAnalysis, AddressOf CanRunAnalysis)
        End Get
    End Property

    ''' <summary>
    ''' Executable unless the page permission reports read-only. The second argument passed to
    ''' IsReadOnly is False.
    ''' </summary>
    Public ReadOnly Property SaveColumnOrder() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveColumnOrder, Function(obj) SecurityManager.IsReadOnly(AppPermission.Vendor_Risk_Analysis, False) <> True)
        End Get
    End Property

    ''' <summary>
    ''' This command and the three below have no can-execute test. Their availability comes from the
    ''' view binding the matching *Enabled flags.
    ''' </summary>
    Public ReadOnly Property CreateInvestigations() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCreateInvestigations)
        End Get
    End Property
    Public ReadOnly Property AssignRandomRisk() As ICommand
        Get
            Return New RelayCommand(AddressOf OnAssignRandomRisk)
        End Get
    End Property
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Uses the model query GetPeerGroupsExcludingMAR. ConvertAll wraps each group in a filter item
    ''' that carries the selection callback, and the setter replaces the list and raises
    ''' notification.
    ''' </summary>
    Private Sub GetPeerGroups()

        Dim _PeerGroups As List(Of PeerGroup) = PeerGroup.GetPeerGroupsExcludingMAR()

        PeerGroups = _PeerGroups.ConvertAll(Function(Item)
                                                Return New PeerGroupFilterItem(Item, AddressOf OnPeerGroupSelectionChanged)
                                            End Function)

    End Sub
    ''' <summary>
    ''' Appends to the existing list, so a second call would add duplicate entries. RemoveHandler
    ''' before AddHandler ensures each item ends up with one subscription.
    ''' </summary>
    Private Sub GetGeographicAreas()
        Dim _GeographicAreas As IList(Of Model.GeographicArea) = Model.GeographicArea.GetAllGeographicArea()

        Dim _GeographicArea As GeographicAreaFilterItem

        For Each _GeoAreaModel As Model.GeographicArea In _GeographicAreas
            _GeographicArea = New GeographicAreaFilterItem()
            _GeographicArea.ID = _GeoAreaModel.ID
            _GeographicArea.Name = _GeoAreaModel.Name
            RemoveHandler _GeographicArea.GeographicAreaSelectionChanged, AddressOf OnGeographicAreaSelectionChanged
            AddHandler _GeographicArea.GeographicAreaSelectionChanged, AddressOf OnGeographicAreaSelectionChanged
            GeographicAreas.Add(_GeographicArea)
        Next
    End Sub
    ''' <summary>
    ''' The LINQ query copies the configured store types into a new list without filtering. The loop
    ''' then works on that snapshot.
    ''' </summary>
    Private Sub GetStoreTypes()
        Dim _VendorStoreTypes As IList(Of VendorStoreType) = ConfigurationVM.VendorStoreTypes
        Dim _StoreTypes As List(Of VendorStoreType) = (From _Item In _VendorStoreTypes Select _Item).ToList()

        Dim _StoreType As StoreTypeFilterItem

        For Each _VendorStoreType As VendorStoreType In _StoreTypes
            _StoreType = New StoreTypeFilterItem()
            _StoreType.ID = _VendorStoreType.ID
            _StoreType.Name = _VendorStoreType.Name
            RemoveHandler _StoreType.StoreTypeSelectionChanged, AddressOf OnStoreTypeSelectionChanged
            AddHandler _StoreType.StoreTypeSelectionChanged, AddressOf OnStoreTypeSelectionChanged
            StoreTypes.Add(_StoreType)
        Next
    End Sub
    ''' <summary>
    ''' Skips only suppliers explicitly marked inactive. An IsActive of Nothing counts as active, so
    ''' a supplier with IsActive True or Nothing gets a filter item, and one with False does not.
    ''' </summary>
    Private Sub GetFormulaSuppliers()
        Dim _FormulaSuppliers As IList(Of Model.FormulaSupplier) = Model.FormulaSupplier.GetAllFormulaSuppliers()

        Dim _FormulaSupplier As FormulaSupplierFilterItem

        For Each _FormulaSupplierModel As Model.FormulaSupplier In _FormulaSuppliers
            If _FormulaSupplierModel.IsActive.HasValue AndAlso _FormulaSupplierModel.IsActive.Value = False Then
                Continue For
            End If
            _FormulaSupplier = New FormulaSupplierFilterItem()
            _FormulaSupplier.ID = _FormulaSupplierModel.ID
            _FormulaSupplier.Name = _FormulaSupplierModel.Name
            RemoveHandler _FormulaSupplier.FormulaSupplierSelectionChanged, AddressOf OnFormulaSupplierSelectionChanged
            AddHandler _FormulaSupplier.FormulaSupplierSelectionChanged, AddressOf OnFormulaSupplierSelectionChanged
            FormulaSuppliers.Add(_FormulaSupplier)
        Next
    End Sub
    Private Sub OnPeerGroupSelectionChanged()

    End Sub
    Private Sub OnGeographicAreaSelectionChanged()

    End Sub
    Private Sub OnStoreTypeSelectionChanged()

    End Sub
    Private Sub OnFormulaSupplierSelectionChanged()

    End Sub
    ''' <summary>
    ''' Calls the model with Nothing and the composite format "TIP: {0}", then copies every
    ''' indicator's code, name and tooltip into this view model. The caller must assign the returned
    ''' settings, as the constructor and OnRiskSettingsPopupClosed do.
    ''' </summary>
    Private Function GetRiskSettings() As Global.Tormevo.Model.VendorRiskAnalysisSetting
        Dim _Setting As Global.Tormevo.Model.VendorRiskAnalysisSetting = Global.Tormevo.Model.VendorRiskAnalysis.GetRiskSettings(Nothing, "TIP: {0}")

        LowVarianceInPriceCode = _Setting.LowVarianceInPriceCode
        LowVarianceInPriceName = _Setting.LowVarianceInPriceName
        LowVarianceInPriceToolTip = _Setting.LowVarianceInPriceToolTip
        LowVarianceComparedToMaximumCode = _Setting.LowVarianceComparedToMaximumCode
        LowVarianceComparedToMaximumName = _Setting.LowVarianceComparedToMaximumName
        LowVarianceComparedToMaximumToolTip = _Setting.LowVarianceComparedToMaximumToolTip

        HighPercentAtSamePriceCode = _Setting.HighPercentAtSamePriceCode
        HighPercentAtSamePriceName = _Setting.HighPercentAtSamePriceName
        HighPercentAtSamePriceToolTip = _Setting.HighPercentAtSamePriceToolTip
        HighVarianceInFormulaPriceCode = _Setting.HighVarianceInFormulaPriceCode
        HighVarianceInFormulaPriceName = _Setting.HighVarianceInFormulaPriceName
        HighVarianceInFormulaPriceToolTip = _Setting.HighVarianceInFormulaPriceToolTip
        HighAveragePriceInPeerGroupCode = _Setting.HighAveragePriceInPeerGroupCode
        HighAveragePriceInPeerGroupName = _Setting.HighAveragePriceInPeerGroupName
        HighAveragePriceInPeerGroupToolTip = _Setting.HighAveragePriceInPeerGroupToolTip
        HighAveragePriceComparedToMARCode = _Setting.HighAveragePriceComparedToMARCode
        HighAveragePriceComparedToMARName = _Setting.HighAveragePriceComparedToMARName
        HighAveragePriceComparedToMARToolTip = _Setting.HighAveragePriceComparedToMARToolTip
        RedeemedPriceHigherThanListPriceCode = _Setting.RedeemedPriceHigherThanListPriceCode
        RedeemedPriceHigherThanListPriceName = _Setting.RedeemedPriceHigherThanListPriceName
        RedeemedPriceHigherThanListPriceToolTip = _Setting.RedeemedPriceHigherThanListPriceToolTip
        HighPercentOfHighPricedchecksCode = _Setting.HighPercentOfHighPricedchecksCode
        HighPercentOfHighPricedchecksName = _Setting.HighPercentOfHighPricedchecksName
        HighPercentOfHighPricedchecksToolTip = _Setting.HighPercentOfHighPricedchecksToolTip
        HighVolumeOfWICBusinessCode = _Setting.HighVolumeOfWICBusinessCode
        HighVolumeOfWICBusinessName = _Setting.HighVolumeOfWICBusinessName
        HighVolumeOfWICBusinessToolTip = _Setting.HighVolumeOfWICBusinessToolTip
        LowVolumeOfWICBusinessCode = _Setting.LowVolumeOfWICBusinessCode
        LowVolumeOfWICBusinessName = _Setting.LowVolumeOfWICBusinessName
        LowVolumeOfWICBusinessToolTip = _Setting.LowVolumeOfWICBusinessToolTip
        VolumeOfWICBusinessCode = _Setting.VolumeOfWICBusinessCode
        VolumeOfWICBusinessName = _Setting.VolumeOfWICBusinessName
        VolumeOfWICBusinessToolTip = _Setting.VolumeOfWICBusinessToolTip
        InappropiateVolumeChangeCode = _Setting.InappropiateVolumeChangeCode
        InappropiateVolumeChangeName = _Setting.InappropiateVolumeChangeName
        InappropiateVolumeChangeToolTip = _Setting.InappropiateVolumeChangeToolTip
        HighIncreaseInVolumeOverTimeCode = _Setting.HighIncreaseInVolumeOverTimeCode
        HighIncreaseInVolumeOverTimeName = _Setting.HighIncreaseInVolumeOverTimeName
        HighIncreaseInVolumeOverTimeToolTip = _Setting.HighIncreaseInVolumeOverTimeToolTip
        HighPercentOfGeographicAreaWICBusinessCode = _Setting.HighPercentOfGeographicAreaWICBusinessCode
        HighPercentOfGeographicAreaWICBusinessName = _Setting.HighPercentOfGeographicAreaWICBusinessName
        HighPercentOfGeographicAreaWICBusinessToolTip = _Setting.HighPercentOfGeographicAreaWICBusinessToolTip
        HighWICToTotalSalesRatioCode = _Setting.HighWICToTotalSalesRatioCode
        HighWICToTotalSalesRatioName = _Setting.HighWICToTotalSalesRatioName
        HighWICToTotalSalesRatioToolTip = _Setting.HighWICToTotalSalesRatioToolTip

        HighWICToSNAPRatioCode = _Setting.HighWICToSNAPRatioCode
        HighWICToSNAPRatioName = _Setting.HighWICToSNAPRatioName
        HighWICToSNAPRatioToolTip = _Setting.HighWICToSNAPRatioToolTip

        HighWICPlusSNAPToTotalSalesRatioCode = _Setting.HighWICPlusSNAPToTotalSalesRatioCode
        HighWICPlusSNAPToTotalSalesRatioName = _Setting.HighWICPlusSNAPToTotalSalesRatioName
        HighWICPlusSNAPToTotalSalesRatioToolTip = _Setting.HighWICPlusSNAPToTotalSalesRatioToolTip

        MultipleParticipantComplaintsCode = _Setting.MultipleParticipantComplaintsCode
        MultipleParticipantComplaintsName = _Setting.MultipleParticipantComplaintsName
        MultipleParticipantComplaintsToolTip = _Setting.MultipleParticipantComplaintsToolTip
        CountOfSalesOutsideServiceAreaCode = _Setting.CountOfSalesOutsideServiceAreaCode
        CountOfSalesOutsideServiceAreaName = _Setting.CountOfSalesOutsideServiceAreaName
        CountOfSalesOutsideServiceAreaToolTip = _Setting.CountOfSalesOutsideServiceAreaToolTip
        TotalSalesOutsideServiceAreaCode = _Setting.TotalSalesOutsideServiceAreaCode
        TotalSalesOutsideServiceAreaName = _Setting.TotalSalesOutsideServiceAreaName
        TotalSalesOutsideServiceAreaToolTip = _Setting.TotalSalesOutsideServiceAreaToolTip
        HighHealthRiskRedemptionCode = _Setting.HighHealthRiskRedemptionCode
        HighHealthRiskRedemptionName = _Setting.HighHealthRiskRedemptionName
        HighHealthRiskRedemptionToolTip = _Setting.HighHealthRiskRedemptionToolTip
        ConsecutiveCheckNumbersCode = _Setting.ConsecutiveCheckNumbersCode
        ConsecutiveCheckNumbersName = _Setting.ConsecutiveCheckNumbersName
        ConsecutiveCheckNumbersToolTip = _Setting.ConsecutiveCheckNumbersToolTip
        HighPercentOfManualFoodInstrumentsCode = _Setting.HighPercentOfManualFoodInstrumentsCode
        HighPercentOfManualFoodInstrumentsName = _Setting.HighPercentOfManualFoodInstrumentsName
        HighPercentOfManualFoodInstrumentsToolTip = _Setting.HighPercentOfManualFoodInstrumentsToolTip

        ExcessiveNumberOfCheckErrorsCode = _Setting.ExcessiveNumberOfCheckErrorsCode
        ExcessiveNumberOfCheckErrorsName = _Setting.ExcessiveNumberOfCheckErrorsName
        ExcessiveNumberOfCheckErrorsToolTip = _Setting.ExcessiveNumberOfCheckErrorsToolTip

        VendorWithSanctionsCode = _Setting.VendorWithSanctionsCode
        VendorWithSanctionsName = _Setting.VendorWithSanctionsName
        VendorWithSanctionsToolTip = _Setting.VendorWithSanctionsToolTip

        RecordedInvestigationsCode = _Setting.RecordedInvestigationsCode
        RecordedInvestigationsName = _Setting.RecordedInvestigationsName
        RecordedInvestigationsToolTip = _Setting.RecordedInvestigationsToolTip

        AssociationsWithKnownViolatorsCode = _Setting.AssociationsWithKnownViolatorsCode
        AssociationsWithKnownViolatorsName = _Setting.AssociationsWithKnownViolatorsName
        AssociationsWithKnownViolatorsToolTip = _Setting.AssociationsWithKnownViolatorsToolTip

        OwnershipsWithKnownViolatorsCode = _Setting.OwnershipsWithKnownViolatorsCode
        OwnershipsWithKnownViolatorsName = _Setting.OwnershipsWithKnownViolatorsName
        OwnershipsWithKnownViolatorsToolTip = _Setting.OwnershipsWithKnownViolatorsToolTip

        OccurencesWithInsufficientInventoryCode = _Setting.OccurencesWithInsufficientInventoryCode
        OccurencesWithInsufficientInventoryName = _Setting.OccurencesWithInsufficientInventoryName
        OccurencesWithInsufficientInventoryToolTip = _Setting.OccurencesWithInsufficientInventoryToolTip

        NewVendorCode = _Setting.NewVendorCode
        NewVendorName = _Setting.NewVendorName
        NewVendorToolTip = _Setting.NewVendorToolTip

        RandomlySelectedCode = _Setting.RandomlySelectedCode
        RandomlySelectedName = _Setting.RandomlySelectedName
        RandomlySelectedToolTip = _Setting.RandomlySelectedToolTip

        MonitoringVisitIssuesCode = _Setting.MonitoringVisitIssuesCode
        MonitoringVisitIssuesName = _Setting.MonitoringVisitIssuesName
        MonitoringVisitIssuesToolTip = _Setting.MonitoringVisitIssuesToolTip

        HighShelfPricesInPeerGroupCode = _Setting.HighShelfPricesInPeerGroupCode
        HighShelfPricesInPeerGroupName = _Setting.HighShelfPricesInPeerGroupName
        HighShelfPricesInPeerGroupToolTip = _Setting.HighShelfPricesInPeerGroupToolTip

        MissedTrainingCode = _Setting.MissedTrainingCode
        MissedTrainingName = _Setting.MissedTrainingName
        MissedTrainingToolTip = _Setting.MissedTrainingToolTip

        TotalHighRiskAssessmentCode = _Setting.TotalHighRiskAssessmentCode
        TotalHighRiskAssessmentName = _Setting.TotalHighRiskAssessmentName
        TotalHighRiskAssessmentToolTip = _Setting.TotalHighRiskAssessmentToolTip

        Return _Setting
    End Function
    ''' <summary>
    ''' Copies the created and last-modified audit values from the settings model. If the settings
    ''' are Nothing, AuditDetailsVM is left unassigned. Only the constructor calls this method.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        If m_ModelRiskAnalysisSettings IsNot Nothing Then
            ' Initialize Settings Audit
            AuditDetailsVM = New AuditDetails
            AuditDetailsVM.CreatedDate = m_ModelRiskAnalysisSettings.CreatedDate
            AuditDetailsVM.CreatedByUser = m_ModelRiskAnalysisSettings.CreatedBy
            AuditDetailsVM.LastModifiedDate = m_ModelRiskAnalysisSettings.LastModifiedDate
            AuditDetailsVM.LastModifiedByUser = m_ModelRiskAnalysisSettings.LastModifiedBy
        End If
    End Sub
    ''' <summary>
    ''' Chooses widths from the two visibility fields. Calculation view on gives 200, 175 and 150.
    ''' Calculation off with scores on gives 75 for all three. Both off gives 60 for all three.
    ''' </summary>
    Private Sub ResizeColumns()
        If m_CalcVisible Then
            ColumnSize = 200
            SmallColumnSize = 175
            VerySmallColumnSize = 150
        Else
            If m_ScoreVisible Then
                ColumnSize = 75
                SmallColumnSize = 75
                VerySmallColumnSize = 75
            Else
                ColumnSize = 60
                SmallColumnSize = 60
                VerySmallColumnSize = 60
            End If

        End If

        RaisePropertyChanged("ColumnSize", "SmallColumnSize", "VerySmallColumnSize")
    End Sub
    ''' <summary>
    ''' Saves the whole settings model, which includes any column orders changed through the *Order
    ''' properties. A status message is published afterwards.
    ''' </summary>
    Private Sub OnSaveColumnOrder(NavigateTo As Object)
        ' Save Columns
        m_ModelRiskAnalysisSettings.Save()
        ' Publish Status Message
        Dim _Status As StatusMessageEventArgs = New StatusMessageEventArgs(StringTable.Vendor.InformationalMessages.SaveRiskAnalysisSettingsSuccess, StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Global.Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent)().Publish(_Status)
    End Sub
    ''' <summary>
    ''' Each open builds a fresh popup around the current settings model with the maintain
    ''' permission code. It is marked clean after ShowPopup is set.
    ''' </summary>
    Private Sub OnRiskSettingsPopup(NavigateTo As Object)
        RiskAnalysisSettings = New VendorRiskAnalysisSettings(m_ModelRiskAnalysisSettings)
        RiskAnalysisSettings.AppPermissionCode = AppPermission.SystemSettings_RevSettings_RevVendorRishAnalysis_MaintainVendorRiskAnalysis
        ' Share MessageBox with VendorRiskAnalysisItem
        RiskAnalysisSettings.MessageBoxVM = MessageBoxVM
        RiskAnalysisSettings.ShowPopup = True
        RiskAnalysisSettings.PageIsDirty = False

        ' The popup object is new, so RemoveHandler finds nothing to remove. The pair still
        ' guarantees that exactly one SaveButtonPressed subscription exists.
        RemoveHandler RiskAnalysisSettings.SaveButtonPressed, AddressOf OnRiskSettingsPopupClosed
        AddHandler RiskAnalysisSettings.SaveButtonPressed, AddressOf OnRiskSettingsPopupClosed
    End Sub
    ''' <summary>
    ''' Reloads settings from the model instead of taking them from the popup, which also refreshes
    ''' every code, name and tooltip. Rows already on screen keep a reference to the settings object
    ''' they were built with.
    ''' </summary>
    Private Sub OnRiskSettingsPopupClosed()
        ModelRiskAnalysisSettings = GetRiskSettings()
        RaisePropertyChanged()
    End Sub
    ''' <summary>
    ''' Same popup pattern as OnRiskSettingsPopup, using the FI settings model and the criteria
    ''' permission code. The popup's dirty flag is not reset here.
    ''' </summary>
    Private Sub OnFISettingsPopup(NavigateTo As Object)
        RiskAnalysisFISettings = New VendorRiskAnalysisFISettings(m_ModelRiskAnalysisFISettings)
        RiskAnalysisFISettings.AppPermissionCode = AppPermission.SystemSettings_RevSettings_RevVendorRishAnalysis_SelectVendorRiskAnalysisCriteria

        ' Share MessageBox with VendorRiskAnalysisItem
        RiskAnalysisFISettings.MessageBoxVM = MessageBoxVM

        RiskAnalysisFISettings.ShowPopup = True

        RemoveHandler RiskAnalysisFISettings.SaveButtonPressed, AddressOf OnFISettingsPopupClosed
        AddHandler RiskAnalysisFISettings.SaveButtonPressed, AddressOf OnFISettingsPopupClosed
    End Sub
    ''' <summary>
    ''' Fetches the FI settings again and recomputes RunAnalysisEnabled from their food instrument
    ''' type links. The next CreateFilter picks up the new type IDs.
    ''' </summary>
    Private Sub OnFISettingsPopupClosed()
        m_ModelRiskAnalysisFISettings = Global.Tormevo.Model.VendorRiskAnalysis.GetCurrentFITypeSettings()
        If m_ModelRiskAnalysisFISettings.VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Count > 0 Then
            RunAnalysisEnabled = True
        Else
            RunAnalysisEnabled = False
        End If

    End Sub
    ' Show Animation the Background Save is running
    Private Sub OnRunAnalysis(Paramater As Object)
        ' Turns the busy indicator on before the work is handed off. OnThreadedRun turns it off on
        ' both its valid and invalid paths.
        Me.IsPageLoading = True

        ' Passes one action with the command parameter to StartAsynchronousTasks. OnThreadedRun
        ' does not use that parameter.
        Me.StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {
            New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedRun, Paramater)
        })
    End Sub
    ' Create Model Filter for Analysis
    Private Function CreateFilter() As Global.Tormevo.Model.VendorHighRiskAnalysisFilter
        ' Builds a new filter from the current page state each time it runs. Changing dates or
        ' selections after a run has no effect until the next run.
        Dim _Filter As Global.Tormevo.Model.VendorHighRiskAnalysisFilter = New Global.Tormevo.Model.VendorHighRiskAnalysisFilter

        _Filter.StartDate = Me.StartDate
        _Filter.EndDate = Me.EndDate
        _Filter.StateID = AppUser.SelectedStateAgency.ID

        ' Each list holds the IDs of the selected items only. For example, three peer groups with
        ' the first and third selected give a two-element list. No selection gives an empty list.
        _Filter.PeerGroupIDs = (From _I In Me.PeerGroups Where _I.Selected Select _I.ID).ToList()
        _Filter.GeographicAreaIDs = (From _I In Me.GeographicAreas Where _I.Selected Select _I.ID).ToList()
        _Filter.StoreTypeIDs = (From _I In Me.StoreTypes Where _I.Selected Select _I.ID).ToList()
        _Filter.FormulaSupplierIDs = (From _I In Me.FormulaSuppliers Where _I.Selected Select _I.ID).ToList()

        ' The filter gets the same settings instance the page uses, not a copy made here.
        _Filter.Settings = Me.ModelRiskAnalysisSettings

        ' Distinct removes repeated type IDs across links. For example, links with type IDs 4, 4
        ' and 7 give [4, 7]. The property is left unset when the FI settings or their links are
        ' Nothing.
        If m_ModelRiskAnalysisFISettings IsNot Nothing AndAlso m_ModelRiskAnalysisFISettings.VendorRiskAnalysisFISettingsToFoodInstrumentTypes IsNot Nothing Then
            _Filter.FoodInstrumentTypeIDs = (From i In m_ModelRiskAnalysisFISettings.VendorRiskAnalysisFISettingsToFoodInstrumentTypes Select i.FoodInstrumentTypeID).Distinct().ToList()
        End If

        ' When AnalyseTerminatedVendors is False, a one-element exclusion list with a fixed vendor
        ' status ID is sent. When it is True, ExcludeVendorStatusIDs is not assigned.
        If Not AnalyseTerminatedVendors Then
            _Filter.ExcludeVendorStatusIDs = New List(Of Integer) From {8}
        End If

        Return _Filter
    End Function

    ''' <summary>
    ''' The action run through StartAsynchronousTasks. It revalidates both dates from scratch, so
    ''' errors from earlier edits or runs do not linger.
    ''' </summary>
    Private Sub OnThreadedRun(Paramater As Object)
        ClearAllValidationErrors()
        Validate("StartDate")
        Validate("EndDate")

        If IsValid Then
            ' Clears the grid before the analysis call. The empty collection also sets PageIsDirty
            ' False until results arrive.
            Me.VendorRiskAnalysisItems = New ObservableCollection(Of VendorRiskAnalysisItem)

            ' Run Risk Analysis in Background
            ' Create Page Collection and Column Headers
            ' Update List

            m_ModelVendorToVendorRiskAnalysis = Global.Tormevo.Model.VendorRiskAnalysis.RunAnalysis(CreateFilter())

            ' For testing set names for Parameters to VendorID
            ' so they are returned as columns
            If VendorRiskAnalysisItem.ShowAllCalculatedValues Then
                ' Every row's Name is overwritten with its VendorID, and the list is reordered by
                ' VendorID. This happens before rows are built, so the grid reflects both changes.
                m_ModelVendorToVendorRiskAnalysis.ForEach(Sub(m) m.Name = m.VendorID)
                m_ModelVendorToVendorRiskAnalysis = (From m In m_ModelVendorToVendorRiskAnalysis Order By m.VendorID).ToList()
            End If

            Dim _VendorRiskAnalysisItems As List(Of VendorRiskAnalysisItem) = New List(Of VendorRiskAnalysisItem)
            ' Each row wraps one model result together with the current settings object.
            ' RemoveRandomlySelectedScore is then called on every row, and OnAssignRandomRisk
            ' later calls AssignRandomlySelectedScore.
            m_ModelVendorToVendorRiskAnalysis.ForEach(Sub(m) _VendorRiskAnalysisItems.Add(New VendorRiskAnalysisItem(m, Me.m_ModelRiskAnalysisSettings)))
            _VendorRiskAnalysisItems.ForEach(Sub(m) m.RemoveRandomlySelectedScore())
            ' Assigning a non-empty collection marks the page dirty, so unsaved results count as
            ' changes.
            Me.VendorRiskAnalysisItems = New ObservableCollection(Of VendorRiskAnalysisItem)(_VendorRiskAnalysisItems)

            UpdateCounts()

            ' Make Grid Visible
            DataGridEnabled = True

            ' A new run can be saved, but assignment and investigation stay off until OnSave has
            ' stored it.
            SaveEnabled = True
            AssignRandomRiskEnabled = False
            CreateInvestigationsEnabled = False
        Else
            ' On invalid dates no model call is made, and the existing grid was not cleared,
            ' because that reset sits inside the valid branch.
            IsValidationErrorSummaryVisible = True
        End If

        IsPageLoading = False
    End Sub
    ''' <summary>
    ''' Counts from the raw model list, not the rows. For example, 40 results with 7 at or above the
    ''' threshold give 7 / 40 * 100 = 17.5. Visual Basic's / operator is floating division, so 3 of
    ''' 7 gives 42.857..., rounded to 42.9. The zero guard avoids division by zero.
    ''' </summary>
    Private Sub UpdateCounts()
        Me.VendorCount = m_ModelVendorToVendorRiskAnalysis.Count
        Me.CountOfHighRisk = m_ModelVendorToVendorRiskAnalysis.Where(Function(_item)
                                                                         Return _item.TotalHighRiskAssessment >= ModelRiskAnalysisSettings.TotalRiskScoreThreshold
                                                                     End Function).Count()
        If Me.VendorCount = 0 Then
            Me.PercentOfHighRisk = 0
        Else
            Me.PercentOfHighRisk = Decimal.Round((Me.CountOfHighRisk / Me.VendorCount) * 100, 1, MidpointRounding.AwayFromZero)
        End If
    End Sub

    ''' <summary>
    '''  Creates and saves Investigations only for a High Risk Assessments that are not flagged as currently under investigation 
    ''' </summary>
    ''' <param name="NavigateTo">Not used</param>
    ''' <remarks></remarks>
    Private Sub OnCreateInvestigations(NavigateTo As Object)
        ' Only rows both ticked for investigation and still enabled are sent to the model.
        Dim _VendorIDs As List(Of Integer) = (From _i In VendorRiskAnalysisItems Where _i.Investigate And _i.InvestigateEnabled Select _i.VendorID).ToList()
        m_ModelRiskAnalysis.CreateInvestigations(_VendorIDs)

        ' Now update the enabled and UnderInvestigation flags
        For Each item In Me.VendorRiskAnalysisItems
            If item.Investigate Then
                item.NumberOfInvestigations += 1
                item.UnderInvestigation = True
                item.Investigate = False
                item.InvestigateEnabled = False
            End If
        Next
        ' Publish Status Message
        Dim _Status As StatusMessageEventArgs = New StatusMessageEventArgs(StringTable.Investigation.InformationalMessages.BatchSaveSuccess, StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Global.Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent)().Publish(_Status)
        ' The batch has been written, so the page is marked clean. Random assignment is switched
        ' off as well.
        PageIsDirty = False
        AssignRandomRiskEnabled = False
    End Sub
    ''' <summary>
    ''' ToList takes a snapshot of the rows and assigns each a random-selection score. Only rows not
    ''' already under investigation whose RandomlySelectedFail is set are then ticked.
    ''' </summary>
    Private Sub OnAssignRandomRisk(NavigateTo As Object)

        Me.VendorRiskAnalysisItems.ToList().ForEach(Sub(m) m.AssignRandomlySelectedScore())
        Dim _RandomlySelectedVendors As List(Of VendorRiskAnalysisItem) = VendorRiskAnalysisItems.Where(Function(m) m.UnderInvestigation = False AndAlso m.RandomlySelectedFail).ToList()
        ' Mark All Randomly Selected as Investigate
        ' RaisePropertyChanged is called 
        _RandomlySelectedVendors.ForEach(Sub(m) m.Investigate = True)
        ' The collection instance is unchanged, so this explicit notification is what prompts
        ' bindings to re-read it.
        RaisePropertyChanged("VendorRiskAnalysisItems")

        ' So that Risk Analysis does not display those vendors who are "Under Investigations" with checkmarks in "Randomly Selected" column
        UpdateCounts()
        ' Disabled straight after use, so random assignment runs at most once per saved analysis.
        AssignRandomRiskEnabled = False

        ' Saves the same analysis record OnSave prepared, then marks the page clean and publishes
        ' the success message.
        m_ModelRiskAnalysis.SaveRiskAnalysis()
        PageIsDirty = False

        ' Publish Status Message
        Dim _Status As StatusMessageEventArgs = New StatusMessageEventArgs(StringTable.Vendor.InformationalMessages.SaveRiskAnalysisSuccess, StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Global.Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent)().Publish(_Status)
    End Sub
    ''' <summary>
    ''' Save goes through CheckPreSaveValidation. If the dates are valid, it copies the dates, the
    ''' settings IDs and the current result list onto the analysis record, with today as the
    ''' analysis date. The save relies on a prior run, which SaveEnabled reflects.
    ''' </summary>
    Private Sub OnSave(navigateTo As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()

        If IsValid Then
            'Update Model with Model Data
            m_ModelRiskAnalysis.AnalysisDate = Date.Today
            m_ModelRiskAnalysis.StartDate = If(StartDate.HasValue, StartDate.Value, Date.MinValue)
            m_ModelRiskAnalysis.EndDate = If(EndDate.HasValue, EndDate.Value, Date.MinValue)
            m_ModelRiskAnalysis.VendorRiskAnalysisSettingsID = ModelRiskAnalysisSettings.ID
            m_ModelRiskAnalysis.VendorRiskAnalysisFISettingsID = m_ModelRiskAnalysisFISettings.ID

            m_ModelRiskAnalysis.VendorToVendorRiskAnalysis = m_ModelVendorToVendorRiskAnalysis
            m_ModelRiskAnalysis.SaveRiskAnalysis()
            SaveEnabled = False
            ' Enabled only when random selection is active, its threshold is above zero, and some
            ' row's random score reaches that threshold. For example, threshold 3 with scores 1,
            ' Nothing and 4: Nothing becomes -1, and 4 ≥ 3 enables it. A threshold of Nothing
            ' becomes 0, which fails the above-zero test.
            AssignRandomRiskEnabled = If(ModelRiskAnalysisSettings.RandomlySelectedActive AndAlso
                        ModelRiskAnalysisSettings.RandomlySelectedThreshold.GetValueOrDefault(0) > 0 AndAlso
                        Me.VendorRiskAnalysisItems IsNot Nothing AndAlso
                        Me.VendorRiskAnalysisItems.Any(Function(m) m.RandomlySelectedScore.GetValueOrDefault(-1) >= ModelRiskAnalysisSettings.RandomlySelectedThreshold.GetValueOrDefault(0)),
                        True, False)
            ' Investigations become available only once the analysis has been stored.
            CreateInvestigationsEnabled = True

            ' Enable the Assign and Investigate Buttons now that it has been saved
            For Each _item As VendorRiskAnalysisItem In Me.VendorRiskAnalysisItems
                ' Every row may now be assigned high risk. Rows already under investigation cannot
                ' be ticked for investigation again.
                _item.AssignHighRiskEnabled = True
                _item.InvestigateEnabled = Not _item.UnderInvestigation
            Next
            ' Publish Status Message
            Dim _Status As StatusMessageEventArgs = New StatusMessageEventArgs(StringTable.Vendor.InformationalMessages.SaveRiskAnalysisSuccess, StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of Global.Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent)().Publish(_Status)
            PageIsDirty = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Publishes a navigate-back event with no payload. This handler does not check PageIsDirty
    ''' before leaving.
    ''' </summary>
    Private Sub OnCancel(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    ' Validate the Page
    Public Overrides Sub CheckPreSaveValidation()
        ' Validates only fields that have not been validated yet, so a date already checked keeps
        ' its existing error state.
        If HasBeenValidated("StartDate") = False Then
            Validate("StartDate")
        End If

        If HasBeenValidated("EndDate") = False Then
            Validate("EndDate")
        End If
    End Sub
    ''' <summary>
    ''' Public, so other code can validate a single field. Names other than StartDate and EndDate
    ''' match no Case and do nothing.
    ''' </summary>
    Public Sub Validate(propertyName As String)

        Select Case propertyName
            ' Each branch raises notification for its date after checking it, so the bound control
            ' refreshes its error display.
            Case "StartDate"
                ' Both Nothing and TormevoDate.MinValue count as a missing start date. A start
                ' date later than TormevoDate.Today is rejected, while today itself is allowed.
                If StartDate Is Nothing OrElse StartDate = Tormevo.Model.TormevoDate.MinValue Then
                    Me.AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
                Else
                    If StartDate > Tormevo.Model.TormevoDate.Today Then
                        Me.AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.StartDateCannotBeFuture, MessageType.Erratum)
                    End If
                End If
                Me.RaisePropertyChanged("StartDate")
            Case "EndDate"
                ' Not sure, but should End Date be required to be greater than today's date?  Consider never being able to do a
                ' month batch after the beginning of the month.  Therefore, the end date requirement should be
                ' greater than the start date.  The intended business rule still needs to be confirmed.
                If EndDate Is Nothing OrElse EndDate = Tormevo.Model.TormevoDate.MinValue Then
                    Me.AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.EndRequired, MessageType.Erratum)
                Else
                    ' StartDate is nullable, so when it is Nothing this comparison yields Nothing,
                    ' which If treats as False. In that case only the start-date error appears.
                    ' For example, an end date of the 5th after a start date of the 10th in the
                    ' same month adds the comparison error.
                    If EndDate < StartDate Then
                        Me.AddValidationError(propertyName, StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                    End If
                End If
                ' Raised even when no error was added, so an error cleared earlier also disappears
                ' from the view.
                Me.RaisePropertyChanged("EndDate")
        End Select

    End Sub
#End Region
End Class
