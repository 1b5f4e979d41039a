''' <summary>
''' Previews the food instruments about to be issued and applies the food distribution rules to
''' them.
''' </summary>
Public Class FoodInstrumentsPreview
    Inherits ViewModelBase

    Dim m_FoodInstrumentIssuanceSummaryList As IList(Of FoodInstrumentIssuancePreviewHelper)
    ''' <summary>The food instruments shown in the preview, one row per instrument.</summary>
    Public Property FoodInstrumentIssuanceSummaryList As IList(Of FoodInstrumentIssuancePreviewHelper)
        Get
            Return m_FoodInstrumentIssuanceSummaryList
        End Get
        Set(ByVal value As IList(Of FoodInstrumentIssuancePreviewHelper))
            m_FoodInstrumentIssuanceSummaryList = value
            Me.RaisePropertyChanged("FoodInstrumentIssuanceSummaryList")
        End Set
    End Property

    Dim m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Dim m_IsExpanded As Boolean
    Public Property IsExpanded As Boolean
        Get
            Return Me.m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsExpanded = value
            Me.RaisePropertyChanged("IsExpanded")
        End Set
    End Property

End Class
