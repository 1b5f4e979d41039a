Imports Tormevo.Common
Imports Tormevo.Model

''' <summary>
''' Risk review for one store in one analysis. IsPopup switches between a fixed-size popup and an
''' inline panel, which changes sizes, the grid name and the total label's colon.
''' </summary>
Public Class VendorToVendorRiskAnalysisPopup
  Inherits PopupBase

#Region "Properties"
  ''' <summary>
  ''' Kept as a string like the size properties set beside it in the constructor. In popup mode the
  ''' grid takes 384 of the 480 control height, which leaves 96 for the rest of the layout. Inline,
  ''' the grid equals the control height of 200.
  ''' </summary>
  Private m_GridHeight As String
  Public Property GridHeight As String
    Get
      Return m_GridHeight
    End Get
    Set(value As String)
      m_GridHeight = value
      RaisePropertyChanged("GridHeight")
    End Set
  End Property

  ''' <summary>
  ''' ID of the whole analysis, stored from the constructor argument. Initialize uses it twice: once
  ''' to load the analysis itself, and once with VendorID to find this store's record within it.
  ''' </summary>
  Private m_VendorRiskAnalysisID As Integer
  Public Property VendorRiskAnalysisID As Integer
    Get
      Return m_VendorRiskAnalysisID
    End Get
    Set(value As Integer)
      m_VendorRiskAnalysisID = value
      RaisePropertyChanged("VendorRiskAnalysisID")
    End Set
  End Property

  ''' <summary>
  ''' The store under review. It is used only together with VendorRiskAnalysisID, so the store
  ''' record found depends on both IDs.
  ''' </summary>
  Private m_VendorID As Integer
  Public Property VendorID As Integer
    Get
      Return m_VendorID
    End Get
    Set(value As Integer)
      m_VendorID = value
      RaisePropertyChanged("VendorID")
    End Set
  End Property

  ''' <summary>
  ''' Filled from the string table rather than from the data, so every instance passes the same
  ''' format to the settings lookup.
  ''' </summary>
  Private m_RiskCodeFormat As String
  Public Property RiskCodeFormat As String
    Get
      Return m_RiskCodeFormat
    End Get
    Set(value As String)
      m_RiskCodeFormat = value
      RaisePropertyChanged("RiskCodeFormat")
    End Set
  End Property


  ''' <summary>
  ''' ID of the store's own record, not of the analysis. It is exposed for binding, but nothing in
  ''' this class reads it back.
  ''' </summary>
  Private m_VendorToVendorRiskAnalysisID As Integer
  Public Property VendorToVendorRiskAnalysisID As Integer
    Get
      Return m_VendorToVendorRiskAnalysisID
    End Get
    Set(value As Integer)
      m_VendorToVendorRiskAnalysisID = value
      RaisePropertyChanged("VendorToVendorRiskAnalysisID")
    End Set
  End Property

  ''' <summary>
  ''' Copied as is from the analysis record. Because it is nullable, it holds no value at all when
  ''' the analysis is missing, rather than the Date type's default.
  ''' </summary>
  Private m_StartDate As Date?
  Public Property StartDate As Date?
    Get
      Return m_StartDate
    End Get
    Set(value As Date?)
      m_StartDate = value
      RaisePropertyChanged("StartDate")
    End Set
  End Property

  ''' <summary>
  ''' In this class it is assigned only together with StartDate, from the same analysis record.
  ''' </summary>
  Private m_EndDate As Date?
  Public Property EndDate As Date?
    Get
      Return m_EndDate
    End Get
    Set(value As Date?)
      m_EndDate = value
      RaisePropertyChanged("EndDate")
    End Set
  End Property

  Private m_RiskItems As List(Of VendorToVendorRiskAnalysisRow)
  ''' <summary>
  ''' The setter raises no change event. It is only assigned while the constructor runs, before any
  ''' view reads it, so a later assignment would not refresh the grid.
  ''' </summary>
  Public Property RiskItems As List(Of VendorToVendorRiskAnalysisRow)
    Get
      Return m_RiskItems
    End Get
    Set(value As List(Of VendorToVendorRiskAnalysisRow))
      m_RiskItems = value
    End Set
  End Property

  ''' <summary>
  ''' Kept as text rather than a number, so the view shows the trimmed two-decimal form made in
  ''' Initialize. It stays Nothing when no score could be computed.
  ''' </summary>
  Private m_TotalRiskValue As String
  Public Property TotalRiskValue As String
    Get
      Return m_TotalRiskValue
    End Get
    Set(value As String)
      m_TotalRiskValue = value
      RaisePropertyChanged("TotalRiskValue")
    End Set
  End Property

  ''' <summary>
  ''' Colour as a string, copied from the computed item. It is left Nothing when there is no score.
  ''' </summary>
  Private m_TotalRiskTextColor As String
  Public Property TotalRiskTextColor As String
    Get
      Return m_TotalRiskTextColor
    End Get
    Set(value As String)
      m_TotalRiskTextColor = value
      RaisePropertyChanged("TotalRiskTextColor")
    End Set
  End Property

  ''' <summary>
  ''' Pass state of the total score. It and TotalRiskFailed come from two separate item properties,
  ''' so the view must handle both being False.
  ''' </summary>
  Private m_TotalRiskPassed As Boolean
  Public Property TotalRiskPassed As Boolean
    Get
      Return m_TotalRiskPassed
    End Get
    Set(value As Boolean)
      m_TotalRiskPassed = value
      RaisePropertyChanged("TotalRiskPassed")
    End Set
  End Property

  Private m_TotalRiskFailed As Boolean
  Public Property TotalRiskFailed As Boolean
    Get
      Return m_TotalRiskFailed
    End Get
    Set(value As Boolean)
      m_TotalRiskFailed = value
      RaisePropertyChanged("TotalRiskFailed")
    End Set
  End Property

  ''' <summary>
  ''' Taken from the store record's HighRiskFlag, apart from the computed score. It can therefore be
  ''' set even when the settings record is missing.
  ''' </summary>
  Private m_HighRisk As Boolean
  Public Property HighRisk As Boolean
    Get
      Return m_HighRisk
    End Get
    Set(value As Boolean)
      m_HighRisk = value
      RaisePropertyChanged("HighRisk")
    End Set
  End Property

  ''' <summary>
  ''' Copied from the store record under the same condition as HighRisk, with no dependence on the
  ''' settings.
  ''' </summary>
  Private m_UnderInvestigation As Boolean
  Public Property UnderInvestigation As Boolean
    Get
      Return m_UnderInvestigation
    End Get
    Set(value As Boolean)
      m_UnderInvestigation = value
      RaisePropertyChanged("UnderInvestigation")
    End Set
  End Property


  ''' <summary>
  ''' Label and tooltip pairs like this one are set once by InitializeStrings and do not depend on
  ''' any loaded data.
  ''' </summary>
  Private m_StartDateName As String
  Public Property StartDateName As String
    Get
      Return m_StartDateName
    End Get
    Set(value As String)
      m_StartDateName = value
      RaisePropertyChanged("StartDateName")
    End Set
  End Property


  Private m_StartDateToolTip As String
  Public Property StartDateToolTip As String
    Get
      Return m_StartDateToolTip
    End Get
    Set(value As String)
      m_StartDateToolTip = value
      RaisePropertyChanged("StartDateToolTip")
    End Set
  End Property


  Private m_EndDateName As String
  Public Property EndDateName As String
    Get
      Return m_EndDateName
    End Get
    Set(value As String)
      m_EndDateName = value
      RaisePropertyChanged("EndDateName")
    End Set
  End Property


  Private m_EndDateToolTip As String
  Public Property EndDateToolTip As String
    Get
      Return m_EndDateToolTip
    End Get
    Set(value As String)
      m_EndDateToolTip = value
      RaisePropertyChanged("EndDateToolTip")
    End Set
  End Property


  ''' <summary>
  ''' Unlike the string table labels, this comes from the risk settings, so it stays Nothing when
  ''' the analysis or its settings are missing. For example, a setting name of Total becomes Total:
  ''' in popup mode and stays Total inline.
  ''' </summary>
  Private m_TotalRiskName As String
  Public Property TotalRiskName As String
    Get
      Return m_TotalRiskName
    End Get
    Set(value As String)
      m_TotalRiskName = value
      RaisePropertyChanged("TotalRiskName")
    End Set
  End Property

  ''' <summary>
  ''' Comes from the same settings record as TotalRiskName but gets no colon in either mode.
  ''' </summary>
  Private m_TotalRiskToolTip As String
  Public Property TotalRiskToolTip As String
    Get
      Return m_TotalRiskToolTip
    End Get
    Set(value As String)
      m_TotalRiskToolTip = value
      RaisePropertyChanged("TotalRiskToolTip")
    End Set
  End Property


  ''' <summary>
  ''' Fixed tooltip for the HighRisk indicator. Its text does not change with the flag's value.
  ''' </summary>
  Private m_HighRiskToolTip As String
  Public Property HighRiskToolTip As String
    Get
      Return m_HighRiskToolTip
    End Get
    Set(value As String)
      m_HighRiskToolTip = value
      RaisePropertyChanged("HighRiskToolTip")
    End Set
  End Property

  Private m_UnderInvestigationToolTip As String
  Public Property UnderInvestigationToolTip As String
    Get
      Return m_UnderInvestigationToolTip
    End Get
    Set(value As String)
      m_UnderInvestigationToolTip = value
      RaisePropertyChanged("UnderInvestigationToolTip")
    End Set
  End Property

  ''' <summary>
  ''' The only string in InitializeStrings that depends on IsPopup. Popup and inline modes take two
  ''' different string table entries.
  ''' </summary>
  Private m_DataGridName As String
  Public Property DataGridName As String
    Get
      Return m_DataGridName
    End Get
    Set(value As String)
      m_DataGridName = value
      RaisePropertyChanged("DataGridName")
    End Set
  End Property

  Private m_TipCodeColumnName As String
  Public Property TipCodeColumnName As String
    Get
      Return m_TipCodeColumnName
    End Get
    Set(value As String)
      m_TipCodeColumnName = value
      RaisePropertyChanged("TipCodeColumnName")
    End Set
  End Property

  Private m_TipCodeColumnToolTip As String
  Public Property TipCodeColumnToolTip As String
    Get
      Return m_TipCodeColumnToolTip
    End Get
    Set(value As String)
      m_TipCodeColumnToolTip = value
      RaisePropertyChanged("TipCodeColumnToolTip")
    End Set
  End Property

  Private m_TipNameColumnName As String
  Public Property TipNameColumnName As String
    Get
      Return m_TipNameColumnName
    End Get
    Set(value As String)
      m_TipNameColumnName = value
      RaisePropertyChanged("TipNameColumnName")
    End Set
  End Property

  Private m_TipNameColumnToolTip As String
  Public Property TipNameColumnToolTip As String
    Get
      Return m_TipNameColumnToolTip
    End Get
    Set(value As String)
      m_TipNameColumnToolTip = value
      RaisePropertyChanged("TipNameColumnToolTip")
    End Set
  End Property

  Private m_ResultColumnName As String
  Public Property ResultColumnName As String
    Get
      Return m_ResultColumnName
    End Get
    Set(value As String)
      m_ResultColumnName = value
      RaisePropertyChanged("ResultColumnName")
    End Set
  End Property

  Private m_ResultColumnToolTip As String
  Public Property ResultColumnToolTip As String
    Get
      Return m_ResultColumnToolTip
    End Get
    Set(value As String)
      m_ResultColumnToolTip = value
      RaisePropertyChanged("ResultColumnToolTip")
    End Set
  End Property

  Private m_CancelButtonContent As String
  Public Property CancelButtonContent As String
    Get
      Return m_CancelButtonContent
    End Get
    Set(value As String)
      m_CancelButtonContent = value
      RaisePropertyChanged("CancelButtonContent")
    End Set
  End Property

  Private m_CancelButtonToolTip As String
  Public Property CancelButtonToolTip As String
    Get
      Return m_CancelButtonToolTip
    End Get
    Set(value As String)
      m_CancelButtonToolTip = value
      RaisePropertyChanged("CancelButtonToolTip")
    End Set
  End Property

#End Region

#Region "Initialize and Constructor"
  ''' <summary>
  ''' Fills labels and tooltips from this view's string table section. It reads no loaded data and
  ''' uses IsPopup only for the grid name, which is why it can run before Initialize.
  ''' </summary>
  Private Sub InitializeStrings(IsPopup As Boolean)
    ' HelpLink is cleared, so this view offers no help link.
    HelpLink = Nothing
    ' RiskCodeFormat must be set here, before Initialize runs. Initialize passes it to
    ' GetRiskSettings.
    RiskCodeFormat = StringTable.VendorToVendorRiskAnalysisPopup.RiskCodeFormat
    StartDateName = StringTable.VendorToVendorRiskAnalysisPopup.StartDateName
    StartDateToolTip = StringTable.VendorToVendorRiskAnalysisPopup.StartDateToolTip
    EndDateName = StringTable.VendorToVendorRiskAnalysisPopup.EndDateName
    EndDateToolTip = StringTable.VendorToVendorRiskAnalysisPopup.EndDateToolTip
    HighRiskToolTip = StringTable.VendorToVendorRiskAnalysisPopup.HighRiskToolTip
    UnderInvestigationToolTip = StringTable.VendorToVendorRiskAnalysisPopup.UnderInvestigationToolTip
    DataGridName = If(IsPopup,
                      StringTable.VendorToVendorRiskAnalysisPopup.DataGridPopupName,
                      StringTable.VendorToVendorRiskAnalysisPopup.DataGridNonPopupName)
    TipCodeColumnName = StringTable.VendorToVendorRiskAnalysisPopup.TipCodeColumnName
    TipCodeColumnToolTip = StringTable.VendorToVendorRiskAnalysisPopup.TipCodeColumnToolTip
    TipNameColumnName = StringTable.VendorToVendorRiskAnalysisPopup.TipNameColumnName
    TipNameColumnToolTip = StringTable.VendorToVendorRiskAnalysisPopup.TipNameColumnToolTip
    ResultColumnName = StringTable.VendorToVendorRiskAnalysisPopup.ResultColumnName
    ResultColumnToolTip = StringTable.VendorToVendorRiskAnalysisPopup.ResultColumnToolTip
    CancelButtonContent = StringTable.VendorToVendorRiskAnalysisPopup.CancelButtonContent
  End Sub

  ''' <summary>
  ''' Loads the analysis, then its settings, then the store's record, and copies what each returns
  ''' into properties. Each lookup is checked for Nothing on its own, so a missing settings record
  ''' still lets the dates and flags load.
  ''' </summary>
  Private Sub Initialize(VendorRiskAnalysisID As Integer, VendorID As Integer, IsPopup As Boolean)
    Me.VendorRiskAnalysisID = VendorRiskAnalysisID
    Me.VendorID = VendorID
    ' If the analysis is not found, every value keeps its default: the dates are Nothing, the
    ' flags are False, and the total and rows are Nothing.
    Dim RiskAnalysis = Model.VendorRiskAnalysis.GetVendorRiskAnalysisByID(VendorRiskAnalysisID)
    If RiskAnalysis IsNot Nothing Then
      StartDate = RiskAnalysis.StartDate
      EndDate = RiskAnalysis.EndDate
      ' The settings record is chosen by the settings ID held on the analysis, not by the store.
      Dim RiskSetting = Model.VendorRiskAnalysis.GetRiskSettings(RiskAnalysis.VendorRiskAnalysisSettingsID, RiskCodeFormat)
      If RiskSetting IsNot Nothing Then
        ' The colon is added only in popup mode. The inline label takes the bare setting name.
        TotalRiskName = RiskSetting.TotalHighRiskAssessmentName & If(IsPopup, ":", String.Empty)
        TotalRiskToolTip = RiskSetting.TotalHighRiskAssessmentToolTip
      End If
      ' This is the store's own record within the analysis. The flags and
      ' VendorToVendorRiskAnalysisID are set only when it exists, otherwise the ID stays 0.
      Dim VendorToVendorRiskAnalysis = Model.VendorRiskAnalysis.GetVendorToVendorRiskAnalysisByRiskAnalysisID(VendorRiskAnalysisID, VendorID)
      If VendorToVendorRiskAnalysis IsNot Nothing Then
        VendorToVendorRiskAnalysisID = VendorToVendorRiskAnalysis.ID
        HighRisk = VendorToVendorRiskAnalysis.HighRiskFlag
        UnderInvestigation = VendorToVendorRiskAnalysis.UnderInvestigation
      End If
      ' The score and rows need both the store record and the settings. If either is missing,
      ' TotalRiskPassed and TotalRiskFailed both stay False, so neither state is shown.
      If VendorToVendorRiskAnalysis IsNot Nothing AndAlso RiskSetting IsNot Nothing Then
        ' The item combines the store record with the settings. The colour, both pass and fail
        ' flags, the score text and the row list below are all read from this one object.
        Dim VendorRiskAnalysisItem As New VendorRiskAnalysisItem(VendorToVendorRiskAnalysis, RiskSetting)
        TotalRiskTextColor = VendorRiskAnalysisItem.TotalRiskAssessmentColor
        TotalRiskPassed = VendorRiskAnalysisItem.TotalRiskAssessmentPass
        TotalRiskFailed = VendorRiskAnalysisItem.TotalRiskAssessmentFail
        ' "0.##" keeps at most two decimals and drops trailing zeros. For example, 12.456 becomes
        ' "12.46", 12.5 stays "12.5" and 7.0 becomes "7".
        TotalRiskValue = VendorRiskAnalysisItem.TotalRiskAssessment.ToString("0.##")
        ' IsPopup is passed on so the rows are built for the current mode. Without a score,
        ' RiskItems is never set, and the grid gets Nothing rather than an empty list.
        RiskItems = VendorRiskAnalysisItem.ToPopupList(IsPopup)
      End If
    End If
  End Sub

#End Region

#Region "Constructor"

  ''' <summary>
  ''' All loading happens inside this constructor on the caller's thread with nothing deferred, so
  ''' the object is complete once New returns.
  ''' </summary>
  Public Sub New(VendorRiskAnalysisID As Integer, VendorID As Integer, IsPopup As Boolean)
    ' InitializeStrings must come first because Initialize reads RiskCodeFormat.
    InitializeStrings(IsPopup)
    Initialize(VendorRiskAnalysisID, VendorID, IsPopup)
    ' Sizes are strings so the view can take the star value "*" for inline width. The popup is 640
    ' by 480 with a 384 grid. Inline, both the height and the grid are 200.
    ControlWidth = If(IsPopup, "640", "*")
    ControlHeight = If(IsPopup, "480", "200")
    GridHeight = If(IsPopup, "384", "200")
  End Sub

#End Region

End Class


''' <summary>
''' One indicator row of the review. Passed and Failed are separate flags, so a row can show
''' neither. DisplayOrder holds the indicator's position.
''' </summary>
Public Class VendorToVendorRiskAnalysisRow
  Inherits NotifyPropertyChangedBase
  ''' <summary>
  ''' Takes no arguments. Each value is set afterwards through the properties below, and each of
  ''' those raises a change event.
  ''' </summary>
  Public Sub New()
  End Sub

  Private m_TipCode As String
  Public Property TipCode As String
    Get
      Return m_TipCode
    End Get
    Set(ByVal value As String)
      m_TipCode = value
      RaisePropertyChanged("TipCode")
    End Set
  End Property

  Private m_TipName As String
  Public Property TipName As String
    Get
      Return m_TipName
    End Get
    Set(ByVal value As String)
      m_TipName = value
      RaisePropertyChanged("TipName")
    End Set
  End Property

  ''' <summary>
  ''' Tooltip for this one row, separate from the column tooltips set on the popup.
  ''' </summary>
  Private m_ToolTipText As String
  Public Property ToolTipText As String
    Get
      Return m_ToolTipText
    End Get
    Set(ByVal value As String)
      m_ToolTipText = value
      RaisePropertyChanged("ToolTipText")
    End Set
  End Property

  ''' <summary>
  ''' Holds the position as a number. Nothing in this class sorts by it, so ordering is left to the
  ''' code that builds or shows the list.
  ''' </summary>
  Private m_DisplayOrder As Integer
  Public Property DisplayOrder As Integer
    Get
      Return m_DisplayOrder
    End Get
    Set(ByVal value As Integer)
      m_DisplayOrder = value
      RaisePropertyChanged("DisplayOrder")
    End Set
  End Property

  ''' <summary>
  ''' The value is already formatted as text, just as the popup's total is carried in TotalRiskValue
  ''' rather than as a number.
  ''' </summary>
  Private m_FormattedValue As String
  Public Property FormattedValue As String
    Get
      Return m_FormattedValue
    End Get
    Set(ByVal value As String)
      m_FormattedValue = value
      RaisePropertyChanged("FormattedValue")
    End Set
  End Property

  ''' <summary>
  ''' Colour as a string, the per-row counterpart of TotalRiskTextColor.
  ''' </summary>
  Private m_TextColor As String
  Public Property TextColor As String
    Get
      Return m_TextColor
    End Get
    Set(ByVal value As String)
      m_TextColor = value
      RaisePropertyChanged("TextColor")
    End Set
  End Property

  Private m_Passed As Boolean
  Public Property Passed As Boolean
    Get
      Return m_Passed
    End Get
    Set(ByVal value As Boolean)
      m_Passed = value
      RaisePropertyChanged("Passed")
    End Set
  End Property

  Private m_Failed As Boolean
  Public Property Failed As Boolean
    Get
      Return m_Failed
    End Get
    Set(ByVal value As Boolean)
      m_Failed = value
      RaisePropertyChanged("Failed")
    End Set
  End Property

End Class
