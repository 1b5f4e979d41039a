''' <summary>
''' One vendor's row of a risk analysis as the risk analysis screens show it: the vendor's result
''' of the analysis, judged against the risk analysis settings, with the randomly-selected score
''' and the investigation ticks of the row.
''' </summary>
Public Class VendorRiskAnalysisItem
    Inherits ViewModelBase

    ''' <summary>Colour of a value at or above its threshold.</summary>
    Public Const FailColor As String = "Red"
    ''' <summary>Colour of a value below its threshold.</summary>
    Public Const PassColor As String = "Black"
    ''' <summary>Highest randomly-selected score (scores run from 1 to this).</summary>
    Public Const MaximumRandomlySelectedScore As Integer = 100

    Private Shared ReadOnly m_Random As New Random()

    Private ReadOnly m_VendorToVendorRiskAnalysis As Model.VendorToVendorRiskAnalysis
    Private ReadOnly m_Settings As Model.VendorRiskAnalysisSetting

    ''' <summary>The row of that vendor's result, judged against those settings.</summary>
    Public Sub New(ByVal VendorToVendorRiskAnalysis As Model.VendorToVendorRiskAnalysis, ByVal Settings As Model.VendorRiskAnalysisSetting)
        m_VendorToVendorRiskAnalysis = VendorToVendorRiskAnalysis
        m_Settings = Settings
        m_UnderInvestigation = VendorToVendorRiskAnalysis.UnderInvestigation
    End Sub

    ''' <summary>When set, the analysis shows every calculated value, with the vendor ID as each result's name (for testing).</summary>
    Public Shared Property ShowAllCalculatedValues As Boolean

    Public ReadOnly Property VendorID As Integer
        Get
            Return m_VendorToVendorRiskAnalysis.VendorID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_VendorToVendorRiskAnalysis.Name
        End Get
    End Property

    ''' <summary>The vendor's total high-risk score.</summary>
    Public ReadOnly Property TotalRiskAssessment As Decimal
        Get
            Return m_VendorToVendorRiskAnalysis.TotalHighRiskAssessment
        End Get
    End Property

    ''' <summary>True when the total reaches the settings' total risk score threshold (inclusive).</summary>
    Public ReadOnly Property TotalRiskAssessmentFail As Boolean
        Get
            Return m_Settings.TotalRiskScoreThreshold.HasValue AndAlso TotalRiskAssessment >= m_Settings.TotalRiskScoreThreshold.Value
        End Get
    End Property

    Public ReadOnly Property TotalRiskAssessmentPass As Boolean
        Get
            Return Not TotalRiskAssessmentFail
        End Get
    End Property

    Public ReadOnly Property TotalRiskAssessmentColor As String
        Get
            Return If(TotalRiskAssessmentFail, FailColor, PassColor)
        End Get
    End Property

    Private m_RandomlySelectedScore As Decimal?
    ''' <summary>The randomly-selected score; Nothing until one is assigned.</summary>
    Public Property RandomlySelectedScore As Decimal?
        Get
            Return m_RandomlySelectedScore
        End Get
        Set(ByVal value As Decimal?)
            m_RandomlySelectedScore = value
            RaisePropertyChanged("RandomlySelectedScore")
            RaisePropertyChanged("RandomlySelectedFail")
        End Set
    End Property

    ''' <summary>
    ''' True when randomly-selected is active in the settings, its threshold is above zero and the
    ''' row's score reaches it.
    ''' </summary>
    Public ReadOnly Property RandomlySelectedFail As Boolean
        Get
            Return m_Settings.RandomlySelectedActive AndAlso m_Settings.RandomlySelectedThreshold.GetValueOrDefault(0) > 0 AndAlso
                RandomlySelectedScore.GetValueOrDefault(-1) >= m_Settings.RandomlySelectedThreshold.GetValueOrDefault(0)
        End Get
    End Property

    ''' <summary>Gives the row a random score from 1 to MaximumRandomlySelectedScore.</summary>
    Public Sub AssignRandomlySelectedScore()
        SyncLock m_Random
            RandomlySelectedScore = m_Random.Next(1, MaximumRandomlySelectedScore + 1)
        End SyncLock
    End Sub

    ''' <summary>Takes the row's random score away.</summary>
    Public Sub RemoveRandomlySelectedScore()
        RandomlySelectedScore = Nothing
    End Sub

    Private m_UnderInvestigation As Boolean
    Public Property UnderInvestigation As Boolean
        Get
            Return m_UnderInvestigation
        End Get
        Set(ByVal value As Boolean)
            m_UnderInvestigation = value
            RaisePropertyChanged("UnderInvestigation")
        End Set
    End Property

    Private m_Investigate As Boolean
    ''' <summary>Ticked when an investigation is to be created for the vendor.</summary>
    Public Property Investigate As Boolean
        Get
            Return m_Investigate
        End Get
        Set(ByVal value As Boolean)
            m_Investigate = value
            RaisePropertyChanged("Investigate")
        End Set
    End Property

    Private m_InvestigateEnabled As Boolean
    Public Property InvestigateEnabled As Boolean
        Get
            Return m_InvestigateEnabled
        End Get
        Set(ByVal value As Boolean)
            m_InvestigateEnabled = value
            RaisePropertyChanged("InvestigateEnabled")
        End Set
    End Property

    Private m_AssignHighRiskEnabled As Boolean
    Public Property AssignHighRiskEnabled As Boolean
        Get
            Return m_AssignHighRiskEnabled
        End Get
        Set(ByVal value As Boolean)
            m_AssignHighRiskEnabled = value
            RaisePropertyChanged("AssignHighRiskEnabled")
        End Set
    End Property

    Private m_NumberOfInvestigations As Integer
    Public Property NumberOfInvestigations As Integer
        Get
            Return m_NumberOfInvestigations
        End Get
        Set(ByVal value As Integer)
            m_NumberOfInvestigations = value
            RaisePropertyChanged("NumberOfInvestigations")
        End Set
    End Property

    ''' <summary>
    ''' The row's results as the vendor's risk popup lists them, in display order: the
    ''' randomly-selected score (when active and assigned) and the total high-risk assessment.
    ''' </summary>
    Public Function ToPopupList(ByVal IsPopup As Boolean) As List(Of VendorToVendorRiskAnalysisRow)
        Dim _Rows As New List(Of VendorToVendorRiskAnalysisRow)
        If m_Settings.RandomlySelectedActive AndAlso RandomlySelectedScore.HasValue Then
            _Rows.Add(New VendorToVendorRiskAnalysisRow() With {
                .TipCode = m_Settings.RandomlySelectedCode,
                .TipName = m_Settings.RandomlySelectedName,
                .ToolTipText = m_Settings.RandomlySelectedToolTip,
                .DisplayOrder = m_Settings.RandomlySelectedOrder,
                .FormattedValue = RandomlySelectedScore.Value.ToString("0.##"),
                .TextColor = If(RandomlySelectedFail, FailColor, PassColor),
                .Passed = Not RandomlySelectedFail,
                .Failed = RandomlySelectedFail})
        End If
        _Rows.Add(New VendorToVendorRiskAnalysisRow() With {
            .TipCode = m_Settings.TotalHighRiskAssessmentCode,
            .TipName = m_Settings.TotalHighRiskAssessmentName,
            .ToolTipText = m_Settings.TotalHighRiskAssessmentToolTip,
            .DisplayOrder = m_Settings.TotalRiskOrder,
            .FormattedValue = TotalRiskAssessment.ToString("0.##"),
            .TextColor = TotalRiskAssessmentColor,
            .Passed = TotalRiskAssessmentPass,
            .Failed = TotalRiskAssessmentFail})
        Return _Rows.OrderBy(Function(_Row) _Row.DisplayOrder).ToList()
    End Function

End Class
