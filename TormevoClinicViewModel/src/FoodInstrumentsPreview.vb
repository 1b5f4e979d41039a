''' <summary>
''' Previews the food instruments about to be issued and applies the food distribution rules to
''' them.
''' </summary>
Public Class FoodInstrumentsPreview
    Inherits ViewModelBase

    ''' <summary>
    ''' Stays Nothing until the property is set, and it is not filled anywhere in this class.
    ''' </summary>
    Dim m_FoodInstrumentIssuanceSummaryList As IList(Of FoodInstrumentIssuancePreviewHelper)
    ''' <summary>The food instruments shown in the preview, one row per instrument.</summary>
    Public Property FoodInstrumentIssuanceSummaryList As IList(Of FoodInstrumentIssuancePreviewHelper)
        Get
            Return m_FoodInstrumentIssuanceSummaryList
        End Get
        Set(ByVal value As IList(Of FoodInstrumentIssuancePreviewHelper))
            m_FoodInstrumentIssuanceSummaryList = value
            ' The notice fires only when the whole list is replaced; adding or removing rows in
            ' the current list raises nothing here.
            Me.RaisePropertyChanged("FoodInstrumentIssuanceSummaryList")
        End Set
    End Property

    Dim m_ShowPopup As Boolean
    ''' <summary>
    ''' ShowPopup and IsExpanded are plain flags that notify the view on every set, even when the
    ''' value is unchanged.
    ''' </summary>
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


    ''' <summary>
    ''' The food distribution rules applied to the instruments' benefits, aggregated per first day to
    ''' use (FoodIssuance.ApplyFoodDistributionRulesAndAggregateBenefits).
    ''' </summary>
    Public Shared Function ApplyFoodDistributionRulesAndAggregateBenefits(FoodInstruments As IList(Of FoodInstrumentIssuancePreviewHelper)) As List(Of Tuple(Of Date, List(Of Model.FoodIssuanceAggregation)))
        ' A Nothing argument counts as an empty list. Each instrument becomes one tuple of its
        ' FDTU and fresh copies of its aggregations, so the rules get new objects, not the
        ' helpers' own. Quantity goes through CInt, which rounds half to even (2.5 gives 2, 3.5
        ' gives 4) and throws on overflow. Two instruments with FDTU of the first of March and
        ' April give two tuples, in list order.
        Dim benefits = If(FoodInstruments, New List(Of FoodInstrumentIssuancePreviewHelper)).Select(Function(_FI) New Tuple(Of Date, List(Of Model.FoodIssuanceAggregation))(_FI.FDTU, _FI.FoodIssuanceAggregationList.Select(Function(_A) New Model.FoodIssuanceAggregation With {
            .FoodSubCategory = _A.FoodIssuanceAggregation.FoodSubCategory,
            .Quantity = CInt(_A.Quantity),
            .AlternateFundingSourceID = _A.FoodIssuanceAggregation.AlternateFundingSourceID,
            .IsOrOptionSelected = _A.FoodIssuanceAggregation.IsOrOptionSelected,
            .FoodCategoryDescription = _A.FoodIssuanceAggregation.FoodCategoryDescription,
            .FoodSubCategoryDescription = _A.FoodIssuanceAggregation.FoodSubCategoryDescription,
            .UoM = _A.FoodIssuanceAggregation.UoM}).ToList())).ToList()
        ' The model's list is returned unchanged, with no further filtering.
        Return Model.FoodIssuance.ApplyFoodDistributionRulesAndAggregateBenefits(benefits)
    End Function

End Class
