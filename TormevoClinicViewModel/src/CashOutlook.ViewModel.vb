' Projects a day-by-day cash balance for a chosen forecast model and exposes it as a chart view
' model. Changing DaysDisplayed, SelectedForecastModel or CashBalance re-validates and, when
' valid, rebuilds the chart at once. The generate command does the same work through
' StartAsynchronousTasks while showing a loading state. GenerateChart starts from CashBalance,
' subtracts a daily share of each participation month's food expenditure, adds the projected
' rebate on the rebate payment day, and adds each pre-transaction on its start day. Participation
' months and pre-transactions are fetched once for a fixed 90-day span and reused, and Validate
' rejects DaysDisplayed above 90.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class CashOutlook
    Inherits ViewModelBase

#Region " Member Variables "

    ''' <summary>
    ''' Fetched once in the constructor for today through TotalDays ahead; GenerateChart looks up
    ''' the month for every charted day in this list.
    ''' </summary>
    Private m_ParticipationMonths As IList(Of ParticipationMonth)
    Private m_DaysDisplayed As Integer
    Private m_ForecastModels As List(Of ForecastModel)
    Private m_SelectedForecastModel As ForecastModel
    ''' <summary>
    ''' Balance on day 0 of the projection; it stays 0 until the user sets it.
    ''' </summary>
    Private m_CashBalance As Decimal = 0
    ''' <summary>
    ''' Fixed span of the prefetched data; it equals the 90-day limit that Validate enforces on
    ''' DaysDisplayed.
    ''' </summary>
    Private m_TotalDays As Integer = 90
    Private m_IsChartAreaExpanded As Boolean = False
    Private m_IsGridExpanded As Boolean = False
    Private m_StateAccountingPreTransactions As List(Of StateAccountingPreTransaction)

    Private m_ChartingGraphVM As ChartingGraphVM(Of Integer, Decimal)

#End Region

#Region " Properties "

    ''' <summary>
    ''' Each set, even to the same value, re-validates and, if valid, regenerates the chart
    ''' synchronously.
    ''' </summary>
    Public Property DaysDisplayed As Integer
        Get
            Return m_DaysDisplayed
        End Get
        Set(value As Integer)
            m_DaysDisplayed = value
            RaisePropertyChanged("DaysDisplayed")
            OnSelectionChanged()
        End Set
    End Property

    Public ReadOnly Property ForecastModels As List(Of ForecastModel)
        Get
            If m_ForecastModels Is Nothing Then
                ' Loaded on first read for the current user's state agency, then kept for the life
                ' of the view model.
                m_ForecastModels = ForecastModel.GetAllForecastModels(AppUser.GetStateAgencyID())
            End If

            Return m_ForecastModels
        End Get
    End Property

    Public Property SelectedForecastModel As ForecastModel
        Get
            Return m_SelectedForecastModel
        End Get
        Set(value As ForecastModel)
            m_SelectedForecastModel = value
            ' Unlike the other input setters, this raises no change notification itself; it only
            ' triggers revalidation and redraw.
            OnSelectionChanged()
        End Set
    End Property

    Public Property CashBalance As Decimal
        Get
            Return m_CashBalance
        End Get
        Set(value As Decimal)
            m_CashBalance = value
            RaisePropertyChanged("CashBalance")
            OnSelectionChanged()
        End Set
    End Property

    Public ReadOnly Property TotalDays As Integer
        Get
            Return m_TotalDays
        End Get
    End Property

    Public Property IsChartAreaExpanded As Boolean
        Get
            Return m_IsChartAreaExpanded
        End Get
        Set(value As Boolean)
            m_IsChartAreaExpanded = value
            RaisePropertyChanged("IsChartAreaExpanded")
        End Set
    End Property

    Public Property IsGridExpanded As Boolean
        Get
            Return m_IsGridExpanded
        End Get
        Set(value As Boolean)
            m_IsGridExpanded = value
            RaisePropertyChanged("IsGridExpanded")
        End Set
    End Property

    Public ReadOnly Property StateAccountingPreTransactions As List(Of StateAccountingPreTransaction)
        Get
            ' Loaded once, for today through the full 90 days ahead, then reused on every redraw.
            If m_StateAccountingPreTransactions Is Nothing Then
                m_StateAccountingPreTransactions = New List(Of StateAccountingPreTransaction)
                Dim stateAccountingPreTransactionstemp As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetInRange(TormevoDate.Today.Date, TormevoDate.AddDays(TotalDays))
                For Each item As StateAccountingPreTransaction In stateAccountingPreTransactionstemp

                    m_StateAccountingPreTransactions.Add(item)
                Next

            End If

            Return m_StateAccountingPreTransactions
        End Get
    End Property

    Public Property ChartingGraphVM As ChartingGraphVM(Of Integer, Decimal)
        Get
            Return m_ChartingGraphVM
        End Get
        Private Set(value As ChartingGraphVM(Of Integer, Decimal))
            ' GenerateChart replaces the chart as a whole rather than editing it, so this one
            ' notification makes the view rebind to the new chart.
            m_ChartingGraphVM = value
            RaisePropertyChanged("ChartingGraphVM")
        End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New()

        MyBase.New()

        'Set help topic 
        Me.HelpLink = Help.Cash_Outlook

        ' Assigned to the field so no redraw runs yet. The months must be loaded before the
        ' forecast model assignment below, because that setter triggers the first validation and
        ' chart. ForecastModels must hold at least one model.
        Me.m_DaysDisplayed = 90
        m_ParticipationMonths = ParticipationMonth.GetInRange(TormevoDate.Today.Date, TormevoDate.AddDays(TotalDays))
        SelectedForecastModel = ForecastModels(0)
    End Sub

#End Region

#Region " Commands "


    ''' <summary>
    ''' Each read returns a fresh RelayCommand bound to its handler.
    ''' </summary>
    Public ReadOnly Property GenerateChartCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnGenerateChart)
        End Get
    End Property


    Public ReadOnly Property CloseCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Onclose)
        End Get
    End Property
    Public ReadOnly Property DaysDisplayedChangeCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDaysDisplayedChanged)
        End Get
    End Property
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Clears every existing error first, then runs Validate for each of the two checked properties
    ''' not yet marked as validated; the result drives IsValid.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        ClearAllValidationErrors()

        If Not Me.HasBeenValidated("SelectedForecastModel") Then
            Me.Validate("SelectedForecastModel")
        End If
        If Not Me.HasBeenValidated("DaysDisplayed") Then
            Me.Validate("DaysDisplayed")
        End If


    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Shared by the three input setters. A failed check shows the summary popup and leaves the
    ''' previous chart in place.
    ''' </summary>
    Private Sub OnSelectionChanged()
        CheckPreSaveValidation()
        If IsValid Then
            ShowValidationErrorSummaryPopup = False
            IsChartAreaExpanded = True
            GenerateChart()
        Else
            ShowValidationErrorSummaryPopup = True
        End If

    End Sub


    Private Sub GenerateChart()

        'Create new ChartingGraphVM
        Dim cgvm As New ChartingGraphVM(Of Integer, Decimal)("Duration(in Days)", "Cash Balance(in $)", "C2")

        'Cash Balance Series
        Dim cashBalanceSeries As ChartingGraphVM(Of Integer, Decimal).ChartingSeries = cgvm.CreateChartingSeries("Cash Balance")

        'Set XMin, XMax, and XInterval
        With cgvm
            .XMin = 0
            .XMax = DaysDisplayed

            ' Tick spacing widens with the range: 30 days steps by 1, 60 days by 2, and 90 days by
            ' 3.
            If DaysDisplayed < 45 Then
                .XInterval = 1
            ElseIf DaysDisplayed < 78 Then
                .XInterval = 2
            Else
                .XInterval = 3
            End If
        End With

        Dim startdate As Date = TormevoDate.Today.Date
        Dim enddate As Date = TormevoDate.AddDays(DaysDisplayed)

        'Retrieve/calculate Projected Rebate Amounts and Food Expenditures
        Dim projectedRebateAmounts As New Dictionary(Of Integer, Decimal)
        Dim foodExpenditures As New Dictionary(Of Integer, Decimal)

        ' Rebate and food amounts are looked up once per month here, not once per day in the loop
        ' below.
        For Each pm As ParticipationMonth In m_ParticipationMonths
            projectedRebateAmounts.Add(pm.ID, Me.SelectedForecastModel.GetProjectedRebateAmount(pm.ID))
            foodExpenditures.Add(pm.ID, Me.SelectedForecastModel.GetFoodExpenditureByMonth(pm.ID))
        Next

        Dim currentCashBalance As Decimal = Me.CashBalance
        Dim maxCashBalance As Decimal = currentCashBalance
        Dim minCashBalance As Decimal = currentCashBalance

        Dim rebateDayOfMonth As Integer = BankTransfer.CalculateEstimatedRebateInvoicePaymentDayOfMonth

        Dim currentDate As Date = TormevoDate.Today.Date
        ' Inclusive bounds give DaysDisplayed + 1 points, so 90 days plots days 0 through 90.
        For currentDay As Integer = 0 To DaysDisplayed

            ' A day's month is the earliest-ending participation month whose EndDate is on or
            ' after that day. Its food expenditure is spread evenly, so 31,000 in a 31-day month
            ' takes 1,000 a day.
            Dim currentMonth As ParticipationMonth = m_ParticipationMonths.Where(Function(_Item) startdate.AddDays(currentDay) <= _Item.EndDate).OrderBy(Function(_Item) _Item.EndDate).FirstOrDefault()

            'Substract food expenditures
            currentCashBalance -= foodExpenditures(currentMonth.ID) / currentMonth.DaysInMonth

            'Add rebate amount
            If currentDay > 0 And currentDate.AddDays(currentDay).Day = rebateDayOfMonth Then
                ' Day 0 is excluded, so a rebate falling today is not added. On later days the
                ' month's full projected rebate lands when the calendar day matches the estimated
                ' payment day.
                currentCashBalance += projectedRebateAmounts(currentMonth.ID)
            End If

            ' A pre-transaction counts on the day its StartDate falls that many days after today.
            ' Amounts are added with their sign, so a negative amount lowers the balance.
            Dim dayTransactions As List(Of StateAccountingPreTransaction) = Me.StateAccountingPreTransactions.Select(Function(_StateAccountingPreTransaction) _StateAccountingPreTransaction).Where(Function(_StateAccountingPreTransaction) DateDiff(DateInterval.Day, TormevoDate.Today.Date, _StateAccountingPreTransaction.StartDate) = currentDay).ToList
            For Each item As StateAccountingPreTransaction In dayTransactions

                ' After this day's changes, Math.Truncate drops fractions toward zero, so 1,234.70
                ' becomes 1,234 and -1,234.70 becomes -1,234, and the dropped parts add up across
                ' days.
                currentCashBalance += item.Amount

            Next

            'Truncate currentCashBalance
            currentCashBalance = Math.Truncate(currentCashBalance)

            'Set max and min cash balances
            If currentCashBalance > maxCashBalance Then
                ' Min and max start at the opening balance and track the truncated daily values,
                ' giving the Y-axis range below.
                maxCashBalance = currentCashBalance
            End If

            If currentCashBalance < minCashBalance Then
                minCashBalance = currentCashBalance
            End If

            'Add cashbalance data point to series
            cashBalanceSeries.AddChartingDataPoint(currentDay, currentCashBalance, "Cash Balance")

        Next

        'Set YMax, YMin, and YInterval
        Dim yMaxMultiplier As Decimal = If(maxCashBalance > 0, 1.2D, 0.8D)
        ' The multiplier is chosen by sign so both bounds move outward: a max of -10,000 scales by
        ' 0.8 to -8,000, giving YMax 0, and a min of -10,000 scales by 1.2 to -12,000, giving YMin
        ' -20,000.
        Dim yMinMultiplier As Decimal = If(minCashBalance > 0, 0.8D, 1.2D)

        With cgvm

            ' YMax is the next multiple of 10,000 above the scaled max; YMin is the multiple of
            ' 10,000 at or below the scaled min. A min of 30,000 becomes 24,000, then 20,000; with
            ' a max of 60,000 (72,000, then 80,000) the interval is 12,000.
            .YMax = CInt(Math.Floor(CDbl(maxCashBalance * yMaxMultiplier) / 10000) + 1) * 10000
            .YMin = CInt(Math.Floor(CDbl(minCashBalance * yMinMultiplier) / 10000)) * 10000
            .YInterval = Convert.ToInt32((.YMax - .YMin) / 5)
        End With


        'Set ChartingGraphVM
        Me.ChartingGraphVM = cgvm

    End Sub

    Private Sub Onclose(ByVal e As Object)
        ' Publishes the back-navigation event with no payload through the shared event aggregator.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub


    Private Sub OnDaysDisplayedChanged(ByVal e As Object)
        ' Expects the command parameter to wrap a RoutedPropertyChangedEventArgs(Of Double). CInt
        ' rounds the new value to the nearest integer, with halves going to even, before the
        ' setter redraws.
        DaysDisplayed = CInt(DirectCast(DirectCast(e, EventParameters).EventArgs, RoutedPropertyChangedEventArgs(Of Double)).NewValue)
    End Sub

    Private Sub OnGenerateChart(ByVal e As Object)
        IsPageLoading = True
        ' The chart work runs through StartAsynchronousTasks with the command parameter passed
        ' along; ThreadedChartGeneration clears IsPageLoading when it finishes.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf ThreadedChartGeneration, e)})
    End Sub
    ''' <summary>
    ''' Same validate-then-draw sequence as OnSelectionChanged, but it reports failure through
    ''' IsValidationErrorSummaryVisible rather than the popup flag.
    ''' </summary>
    Private Sub ThreadedChartGeneration(ByVal Obj As Object)
        CheckPreSaveValidation()
        If Not IsValid Then
            'Show Summary
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False

            IsChartAreaExpanded = True

            GenerateChart()
        End If

        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Clears old errors for the named property, then checks only the two known names; any other
    ''' name just has its errors cleared.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "SelectedForecastModel") Then
            If Me.SelectedForecastModel Is Nothing Then
                AddValidationError(propertyName, StringTable.Finance.CashOutlook.ValidationErrorMessages.SelectedForecastModel, MessageType.Erratum)
            End If
        End If


        If String.Equals(propertyName, "DaysDisplayed") Then
            ' 90 itself is allowed, matching the 90-day span that the months and pre-transactions
            ' were fetched for.
            If DaysDisplayed > 90 Then
                AddValidationError(propertyName, "Number of days must be 90 or less.", MessageType.Erratum)
            End If
        End If

    End Sub
#End Region

End Class
