' Compares several forecast models against actual figures for one chosen metric over a fiscal-year
' range. Any change of metric, year count or fund-selector period reruns OnSelectionChanged. That
' method asks each model for monthly projections, charts one series per model plus one Actual
' series, and computes a correlation per model. The new chart and correlation list replace the old
' ones through setters that raise PropertyChanged, so the view rebinds. Cancel publishes a
' navigate-back event.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Regions
Imports Microsoft.Practices.Composite.Events

Public Class CompareForecastModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Held as given, not copied; the same list is read on every rebuild.
    ''' </summary>
    Private Property m_ForecastModels As IList(Of ForecastModel)

    Private m_Metrics As Dictionary(Of Int32, String)
    Private m_SelectedMetric As Int32
    Private m_NumberOfYears As IList(Of Integer)
    Private m_SelectedNumberOfYears As Int32
    Private m_FundSelector As FundSelector
    Private m_ChartingGraphVM As ChartingGraphVM(Of DateTime, Decimal)
    Private m_Correlations As IList(Of Tuple(Of String, Decimal))

    ''' <summary>
    ''' The chart is built before the constructor returns, so ChartingGraphVM and Correlations are
    ''' set as soon as the object exists. Building it also creates FundSelector and subscribes to
    ''' its change event.
    ''' </summary>
    Public Sub New(ByVal ForecastModels As IList(Of ForecastModel))
        MyBase.New()
        Me.m_ForecastModels = ForecastModels
        ' Starts on the first metric key and a one-year range. Both are set through the fields so
        ' the setters do not trigger extra rebuilds.
        m_SelectedMetric = Me.Metrics.Keys(0)
        m_SelectedNumberOfYears = Me.NumberOfYears(0)
        Me.OnSelectionChanged()

    End Sub

    ''' <summary>
    ''' The keys 1 to 6 here must match the Case values in OnSelectionChanged. They also index this
    ''' dictionary when the chart's axis title is looked up.
    ''' </summary>
    Public ReadOnly Property Metrics As Dictionary(Of Int32, String)
        Get
            If m_Metrics Is Nothing Then
                m_Metrics = New Dictionary(Of Int32, String)
                m_Metrics.Add(1, "Number of Participants / Month")
                m_Metrics.Add(2, "Cost per Participant / Month")
                m_Metrics.Add(3, "Food Expenditures")
                m_Metrics.Add(4, "Rebates")
                m_Metrics.Add(5, "Food Cost")
                m_Metrics.Add(6, "Spending Level")
            End If
            Return m_Metrics
        End Get
    End Property

    Public Property SelectedMetric As Int32
        Get
            Return m_SelectedMetric
        End Get
        Set(value As Int32)
            m_SelectedMetric = value
            Me.OnSelectionChanged()
        End Set
    End Property


    Public ReadOnly Property NumberOfYears As IList(Of Integer)
        Get
            If (m_NumberOfYears Is Nothing) Then
                m_NumberOfYears = New List(Of Integer)
                ' Offers one, two or three years. Validate can still reject a choice that reaches
                ' past the current year.
                For i = 1 To 3
                    m_NumberOfYears.Add(i)
                Next
            End If
            Return m_NumberOfYears

        End Get
    End Property

    Public Property SelectedNumberOfYears As Int32
        Get
            Return m_SelectedNumberOfYears
        End Get
        Set(value As Int32)
            m_SelectedNumberOfYears = value
            If Me.Validate() Then
                Me.IsValidationErrorSummaryVisible = False


                Me.OnSelectionChanged()
            Else
                Me.IsValidationErrorSummaryVisible = True
            End If
        End Set
    End Property


    Public ReadOnly Property FundSelector As FundSelector
        Get
            If m_FundSelector Is Nothing Then
                ' Created on first access, which happens during the constructor's rebuild. Agency
                ' and fund pickers are hidden, so only the period can change. Its change event
                ' reruns the rebuild.
                m_FundSelector = New FundSelector(Me.AppPermissionCode)
                m_FundSelector.AgencySelectionVisible = False
                m_FundSelector.FundSelectionVisible = False
                AddHandler m_FundSelector.FundSelectorChanged, AddressOf Me.OnSelectionChanged
            End If
            Return m_FundSelector
        End Get
    End Property


    Public Property ChartingGraphVM As ChartingGraphVM(Of DateTime, Decimal)
        Get
            Return m_ChartingGraphVM
        End Get
        Private Set(ByVal value As ChartingGraphVM(Of DateTime, Decimal))
            m_ChartingGraphVM = value
            Me.RaisePropertyChanged("ChartingGraphVM")
        End Set
    End Property

    Public Property Correlations As IList(Of Tuple(Of String, Decimal))
        Get
            Return m_Correlations
        End Get
        Set(ByVal value As IList(Of Tuple(Of String, Decimal)))
            m_Correlations = value
            Me.RaisePropertyChanged("Correlations")
        End Set
    End Property

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            ' A new command object is returned on each read.
            Return New RelayCommand(New Action(Of Object)(AddressOf Cancel))
        End Get
    End Property

#Region "Methods"
    Private Function Validate() As Boolean
        ' Clears earlier errors for this property first, so repeated failures do not pile up
        ' messages.
        Me.ClearValidationErrors("SelectedNumberOfYears")
        ' Rejects a period that would end past the current year. A start in year Y with 3 years
        ' gives Y+3, which is rejected while TormevoDate is earlier than Y+3.
        Dim startDateWithOffset As DateTime = Me.FundSelector.FiscalYearStartDate
        startDateWithOffset = startDateWithOffset.AddYears(Me.SelectedNumberOfYears)
        If startDateWithOffset.Year > TormevoDate.Year Then
            AddValidationError("SelectedNumberOfYears", StringTable.Finance.ForecastModel.ValidationMessages.InvalidNoofYears, MessageType.Erratum)
            Return False
        End If
        Return True
    End Function


    Private Function InitializeChartingGraph() As ChartingGraphVM(Of DateTime, Decimal)
        ' The X axis is titled "Month" and the Y axis takes the selected metric's label. A key
        ' outside Metrics throws KeyNotFoundException.
        Return New ChartingGraphVM(Of DateTime, Decimal)("Month", Me.Metrics.Item(Me.SelectedMetric))
    End Function

    Private Function GetMaxValue(ByVal List1 As IList(Of Decimal), ByVal List2 As IList(Of Decimal)) As Decimal
        Dim List1MaxValue As Decimal = List1.Max
        Dim List2MaxValue As Decimal = List2.Max
        If (List1MaxValue < List2MaxValue) Then
            List1MaxValue = List2MaxValue
        End If
        Return List1MaxValue

    End Function

    Private Sub IntializeYAxis(ByVal ChartingGraph As ChartingGraphVM(Of DateTime, Decimal), ByVal MaxValue As Decimal)
        With ChartingGraph
            .YMin = 0
            .YMax = MaxValue
            .YInterval = MaxValue / 20
        End With
    End Sub

    Private Sub OnSelectionChanged()
        Dim startDate As DateTime = Me.FundSelector.FiscalYearStartDate
        Dim endDate As DateTime = Me.FundSelector.FiscalYearEndDate
        ' Stretches the end by whole years. For example, with 3 years and a fiscal year ending in
        ' year Y, the range ends in Y+2, giving 36 months of projections.
        If Me.SelectedNumberOfYears > 1 Then
            endDate = endDate.AddYears(Me.SelectedNumberOfYears - 1)
        End If

        Dim CorrelationList As New List(Of Tuple(Of String, Decimal))
        Dim Graph As ChartingGraphVM(Of DateTime, Decimal) = Me.InitializeChartingGraph()
        Dim Actual As IList(Of Decimal) = New List(Of Decimal)
        Dim MonthList As IList(Of ParticipationMonth) = New List(Of ParticipationMonth)
        ' Both start at 0, so the Y axis always includes zero. All-positive data still gets a
        ' minimum of 0, and all-negative data a maximum of 0.
        Dim RunningMaxValue As Decimal
        Dim RunningMinValue As Decimal
        For Each ForecastModel In m_ForecastModels
            Dim Projected As IList(Of Decimal) = New List(Of Decimal)
            Dim Projections As IList(Of Projection) = ForecastModel.GetMonthlyProjections(startDate, endDate)

            ' Models with no projections are skipped. They add no series, no correlation entry and
            ' no change to the Y range.
            If Projections Is Nothing OrElse Projections.Count = 0 Then Continue For


            ' Overwritten per model, as is Actual below. The Actual series after the loop
            ' therefore uses the months and values of the last model that returned data.
            MonthList = Projections.Select(Function(_Item) _Item.ParticipationMonth).ToList

            ' Each case reads the same field from the current and the projected side, so the two
            ' lists line up month by month.
            Select Case Me.SelectedMetric
                Case 1
                    Actual = Projections.Select(Function(_Item) CType(_Item.Current.NumberOfParticipants, Decimal)).ToList
                    Projected = Projections.Select(Function(_Item) CType(_Item.Projected.NumberOfParticipants, Decimal)).ToList
                Case 2
                    Actual = Projections.Select(Function(_Item) CType(_Item.Current.CostPerParticipant, Decimal)).ToList
                    Projected = Projections.Select(Function(_Item) CType(_Item.Projected.CostPerParticipant, Decimal)).ToList
                Case 3
                    Actual = Projections.Select(Function(_Item) CType(_Item.Current.FoodExpenditures, Decimal)).ToList
                    Projected = Projections.Select(Function(_Item) CType(_Item.Projected.FoodExpenditures, Decimal)).ToList
                Case 4
                    Actual = Projections.Select(Function(_Item) CType(_Item.Current.Rebates, Decimal)).ToList
                    Projected = Projections.Select(Function(_Item) CType(_Item.Projected.Rebates, Decimal)).ToList
                Case 5
                    Actual = Projections.Select(Function(_Item) CType(_Item.Current.FoodCost, Decimal)).ToList
                    Projected = Projections.Select(Function(_Item) CType(_Item.Projected.FoodCost, Decimal)).ToList
                Case 6
                    Actual = Projections.Select(Function(_Item) CType(_Item.Current.SpendingLevel, Decimal)).ToList
                    Projected = Projections.Select(Function(_Item) CType(_Item.Projected.SpendingLevel, Decimal)).ToList
            End Select

            ' One correlation per model, pairing its projections with the actual values over the
            ' same months.
            Dim Calculation As New CorrelationCalculation(Actual, Projected)
            Dim Correlation As Decimal = Calculation.Calculate()
            CorrelationList.Add(New Tuple(Of String, Decimal)(ForecastModel.Name, Correlation))
            ' Widens the running range to cover both this model's projections and the actual
            ' values.
            Dim CurrentMaxValue As Decimal = Global.Tormevo.Clinic.ViewModel.ChartingGraphVM(Of DateTime, Decimal).GetMaxValue(Actual, Projected)
            If (RunningMaxValue < CurrentMaxValue) Then
                RunningMaxValue = CurrentMaxValue
            End If

            Dim CurrentMinValue As Decimal = Global.Tormevo.Clinic.ViewModel.ChartingGraphVM(Of DateTime, Decimal).GetMinValue(Actual, Projected)
            If (CurrentMinValue < RunningMinValue) Then
                RunningMinValue = CurrentMinValue
            End If

            Dim ChartingSeries As ChartingGraphVM(Of DateTime, Decimal).ChartingSeries = Graph.CreateChartingSeries(ForecastModel.Name)
            'Fill Graph 1
            For i = 0 To Projected.Count - 1
                ' Each point is dated the first of its month, so series from different models
                ' share X positions.
                ChartingSeries.AddChartingDataPoint(New DateTime(MonthList(i).Year, MonthList(i).Month, 1),
                                        Projected(i), ForecastModel.Name)
            Next
        Next

        ' Adds the Actual series once, after all model series. It is omitted when no model
        ' returned projections.
        If Not Actual Is Nothing AndAlso Actual.Count <> 0 Then
            Dim ChartingSeries As ChartingGraphVM(Of DateTime, Decimal).ChartingSeries = Graph.CreateChartingSeries("Actual")
            For i = 0 To Actual.Count - 1
                ChartingSeries.AddChartingDataPoint(New DateTime(MonthList(i).Year, MonthList(i).Month, 1),
                                    Actual(i), "Actual")
            Next

        End If
        ' Uses the running minimum and maximum gathered across all models.
        ChartingGraphVM.InitializeYAxis(Graph, RunningMinValue, RunningMaxValue)
        ' Assigning through the property raises PropertyChanged, so the view swaps in the fully
        ' built graph at once.
        Me.ChartingGraphVM = Graph
        Me.Correlations = CorrelationList
    End Sub
    Private Sub Cancel()
        ' Publishes with no payload; subscribers to this event handle going back.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

End Class
