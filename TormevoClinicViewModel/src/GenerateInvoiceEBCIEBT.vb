' Builds a monthly EBT invoice for a chosen state agency and participation month, then saves it
' and opens its report. Food cost, rebates, household count and card count come from
' EBCICalculationResult. Per-household fee and per-card cost come from ConfigRequirementsEBCI, and
' an optional adjustment is added into the grand total. Every recalculation goes through
' InvoiceCalculations, which marks the page as loading and schedules AsyncInvoiceCalculations. The
' shared m_ReloadEBCIFromService flag decides whether the service is queried again or only the
' config-based lines are recomputed. Generating saves the pre-transaction, invoice, adjustment and
' invoice settings in that order, because each later record takes the ID of an earlier one, and
' then resets the per-invoice objects.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Utils
Imports Tormevo.Model
Imports Tormevo.Common
Imports Tormevo.Common.Globalization
Imports Tormevo.Common.Handlers
Imports Tormevo.Common.Models.Reports

Public Class GenerateInvoiceEBCIEBT
    Inherits ViewModelBase

#Region "Variable declaration"


    ''' <summary>
    ''' Created on the first successful generate and then reused; each generate overwrites all of
    ''' its fields before saving.
    ''' </summary>
    Private m_StateAgencyInvoiceSetting As StateAgencyInvoiceSetting
    ''' <summary>
    ''' The constructor subscribes to this object's UpdateValues event, so a change in these
    ''' settings reruns the fee and card lines. If the property setter replaces the object, the
    ''' subscription stays on the old instance.
    ''' </summary>
    Private m_ConfigRequirementsEBCI As ConfigRequirementsEBCI = New ConfigRequirementsEBCI(True)
    ''' <summary>
    ''' Nullable Amount is added into the grand total when present. The field is replaced with a new
    ''' object after each generated invoice, so an adjustment applies to one invoice only.
    ''' </summary>
    Private m_EBCIInvoiceAdjustment As EBCIInvoiceAdjustment = New EBCIInvoiceAdjustment
    Private m_PreviousInvoiceMonth As String
    ''' <summary>
    ''' Currency-formatted display text; the numeric values used for totals are kept separately in
    ''' the Nullable(Of Decimal) fields.
    ''' </summary>
    Private m_RedeemedFoodCost As String
    Private m_RebatesReceived As String
    Private m_TotalFoodCost As String
    'This variable is used to store Redeemed food cost and Rebate amount calculation result
    Private m_RedeemedFoodCalculation As Nullable(Of Decimal)

    ''' <summary>
    ''' Written only when the service is reloaded, so a settings-only recalculation multiplies the
    ''' new fee by the last fetched count.
    ''' </summary>
    Private m_HouseholdCount As Int32
    Private m_EBTProcessingFees As String
    Private m_TotalEBTProcessingFees As String
    'This variable is used to store EBT Processing fess calculation result
    Private m_EBTProcessingFeeCalculation As Nullable(Of Decimal)

    ''' <summary>
    ''' Like HouseholdCount, kept between non-reload passes so card cost can be recomputed without
    ''' another service call.
    ''' </summary>
    Private m_EBTCardCount As Int32
    Private m_CostPerEBTCard As String
    Private m_TotalEBTCardCost As String
    'This variable is used to store EBT card cost calculation result
    Private m_EBTCardCalculation As Nullable(Of Decimal)

    ''' <summary>
    ''' Filled in Initialize in descending ID order, so the fallback in SelectedStateAgency is the
    ''' agency with the highest ID.
    ''' </summary>
    Private m_StateAgencies As ObservableCollection(Of StateAgency) = New ObservableCollection(Of StateAgency)
    Private m_SelectedStateAgency As StateAgency
    Private m_GrandTotal As String
    ''' <summary>
    ''' Replaced after each successful generate so the next invoice starts from a new object rather
    ''' than one already saved.
    ''' </summary>
    Private m_StateAccountingPreTransaction As StateAccountingPreTransaction = New StateAccountingPreTransaction()
    Private m_StateAgencyInvoice As StateAgencyInvoice = New StateAgencyInvoice()
    Private m_IsMonthToCloseSelected As Boolean
    ''' <summary>
    ''' Sorted newest first, so the SelectedInvoiceMonth fallback is the most recent month in the
    ''' list.
    ''' </summary>
    Private m_InvoiceMonths As List(Of Model.ParticipationMonth)
    Private m_SelectedInvoiceMonth As Model.ParticipationMonth
    ''' <summary>
    ''' Copied into the invoice's IsPaid on generate; left as Nothing unless the view sets it.
    ''' </summary>
    Private m_PaidInvoice As Nullable(Of Boolean)
    Private m_EBCIHeader As String
    ''' <summary>
    ''' One month after the last invoice's redemption date, or DateTime.MinValue when no previous
    ''' invoice exists.
    ''' </summary>
    Private m_DayAfterEndDateOfLastInvoice As Date
    '-- Begin: Variables for report control
    Private m_EBCIReport As ReportViewerControl

    ''' <summary>
    ''' Report-only values; these two are set only on a service reload, while the two subtotals
    ''' below are refreshed on every pass.
    ''' </summary>
    Private m_RedeemedFoodCostRptParam As Decimal
    Private m_RebatesBilledRptParam As Decimal
    Private m_SubTotalFICostRptParam As Decimal
    Private m_CheckStockCostRptParam As Decimal
    '-- End:

    Private m_MonthlyFoodBreakdown As List(Of FoodInstrumentCostByMonth)
    ''' <summary>
    ''' Handed from InvoiceCalculations to AsyncInvoiceCalculations through a field because the
    ''' scheduled Action takes no arguments.
    ''' </summary>
    Private m_ReloadEBCIFromService As Boolean
#End Region

#Region "Constructor"
    Public Sub New()
        ' Wiring this before Initialize means a settings save at any later point reruns the
        ' calculation with Reload False.
        AddHandler m_ConfigRequirementsEBCI.UpdateValues, AddressOf UpdateValuesCalculation
        EBCIHeader = StringTable.Finance.EBCI.InformationMessages.EBTHeader
        Initialize()
    End Sub
#End Region

#Region " Methods "

    ''' <summary>
    ''' No agency or month is selected yet at this point, so the first calculation runs on the
    ''' getter fallbacks: the highest-ID agency and the newest month.
    ''' </summary>
    Private Sub Initialize()
        Dim messageBox As New MessageBoxVM()
        Me.MessageBoxVM = messageBox
        'Get invoice list for previous month
        For Each stateagency In (From o In Model.Clinic.GetAllStateAgencies() Order By o.ID Descending)
            StateAgencies.Add(stateagency)
        Next

        ' The range ends one month before today. The list is then re-sorted newest first so that
        ' the default month is the latest one available.
        Dim InvoiceMonths As List(Of Model.ParticipationMonth) = Model.ParticipationMonth.GetInRange(CDate("1/1/2013"), Tormevo.Model.TormevoDate.Today.AddMonths(-1))
        Me.InvoiceMonths = (From f In InvoiceMonths Order By f.StartDate Descending).ToList

        Dim lastinvoice As StateAgencyInvoice = Tormevo.Model.StateAgencyInvoice.GetLastStateAgencyInvoiceTransaction(True)
        If lastinvoice IsNot Nothing Then
            ' Shown as the full month name and four-digit year of the last invoice's redemption
            ' date.
            PreviousInvoiceMonth = lastinvoice.LastRedemptionDate.ToString("MMMM yyyy")
            m_DayAfterEndDateOfLastInvoice = lastinvoice.LastRedemptionDate.AddMonths(1)
        Else
            ' Without a previous invoice, the label gets fixed text and the date field gets
            ' DateTime.MinValue.
            PreviousInvoiceMonth = "No Previous Month"
            m_DayAfterEndDateOfLastInvoice = DateTime.MinValue
        End If
        ' Uses the default Reload True, so the first pass fetches service data.
        InvoiceCalculations()
    End Sub


    ''' <summary>
    ''' Runs as a scheduled task. On reload it fetches the food figures and counts; on every pass it
    ''' recomputes the fee and card lines from config times the current counts. Example: a fee of
    ''' 0.125 and 400 households give 50.000, shown as the per-unit fee with three decimals and a
    ''' total of 50.00. If a config rate is Nothing, the product is Nothing: the text becomes empty
    ''' and the value counts as zero later.
    ''' </summary>
    Private Sub AsyncInvoiceCalculations()

        Dim EBCIResult As EBCICalculationResult

        If m_ReloadEBCIFromService Then
            ' Requires at least one agency and one month, since the getters return FirstOrDefault
            ' and their members are read here.
            EBCIResult = EBCICalculationResult.GetEBTEBCICalculationResult(SelectedInvoiceMonth.StartDate, SelectedInvoiceMonth.EndDate, SelectedStateAgency.ID, SelectedInvoiceMonth.ID)
            'Adjust the Redemption formula to use the reversed_date instead of the redemption_date
            Me.RedeemedFoodCost = String.Format("{0:C}", EBCIResult.EBTRedeemedFoodCost)
            Me.RebatesReceived = String.Format("{0:C}", EBCIResult.EBTRebatesInvoiceCost)
            ' Net food cost is redeemed cost minus rebates; for example, 1000.00 redeemed and
            ' 150.00 in rebates give 850.00.
            Me.TotalFoodCost = String.Format("{0:C}", EBCIResult.EBTRedeemedFoodCost - EBCIResult.EBTRebatesInvoiceCost)

            'This variable is used to store Redeemed food cost and Rebate amount calculation result
            m_RedeemedFoodCalculation = EBCIResult.EBTRedeemedFoodCost - EBCIResult.EBTRebatesInvoiceCost
            ' The counts are set before the fee and card lines below, so both lines use the fresh
            ' values in this same pass.
            Me.HouseholdCount = EBCIResult.HouseholdCount

            Me.EBTCardCount = EBCIResult.EBTCardCount
            '-- Begin: Report Settings.
            m_RedeemedFoodCostRptParam = EBCIResult.EBTRedeemedFoodCost
            m_RebatesBilledRptParam = EBCIResult.EBTRebatesInvoiceCost

            ' Kept for GenerateEBCIReport, which passes it into the outlay and participation
            ' calculation.
            m_MonthlyFoodBreakdown = EBCIResult.EBTMonthlyFoodBreakdown
            '-- End:
        End If
        ' Per-unit rates use C3 to show fractions of a cent; totals use the default currency
        ' precision.
        Me.EBTProcessingFees = String.Format("{0:C3}", Me.ConfigRequirementsEBCI.EBTFeePerHouseholdPerMonth)
        Me.TotalEBTProcessingFees = String.Format("{0:C}", Me.ConfigRequirementsEBCI.EBTFeePerHouseholdPerMonth * Me.HouseholdCount)
        'This variable is used to store EBT Processing fess calculation result
        m_EBTProcessingFeeCalculation = Me.ConfigRequirementsEBCI.EBTFeePerHouseholdPerMonth * Me.HouseholdCount

        Me.CostPerEBTCard = String.Format("{0:C3}", Me.ConfigRequirementsEBCI.CostPerEBTCard)
        Me.TotalEBTCardCost = String.Format("{0:C}", Me.ConfigRequirementsEBCI.CostPerEBTCard * Me.EBTCardCount)
        'This variable is used to store EBT card cost calculation result
        m_EBTCardCalculation = Me.ConfigRequirementsEBCI.CostPerEBTCard * Me.EBTCardCount
        '-- Begin: Report Settings.
        m_SubTotalFICostRptParam = If(m_EBTProcessingFeeCalculation.HasValue, m_EBTProcessingFeeCalculation.Value, Decimal.Zero)
        ' The report subtotals fall back to zero when a config rate is missing, so the report
        ' always gets a number.
        m_CheckStockCostRptParam = If(m_EBTCardCalculation.HasValue, m_EBTCardCalculation.Value, Decimal.Zero)
        '-- End:
        CalculateGrandTotal()
        ' Cleared only after the grand total is set, so the loading state covers the whole
        ' recalculation.
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Sums only the parts that have a value, so a missing rate or adjustment adds nothing.
    ''' Example: 850 net food, 50 fees, 12 cards and an adjustment of -5 give 907, displayed as
    ''' currency. A negative adjustment lowers the total.
    ''' </summary>
    Private Sub CalculateGrandTotal()
        Dim InvoiceGrandTotal As Decimal = 0

        If Not (m_RedeemedFoodCalculation Is Nothing) Then
            InvoiceGrandTotal += m_RedeemedFoodCalculation.Value
        End If
        If Not (m_EBTProcessingFeeCalculation Is Nothing) Then
            InvoiceGrandTotal += m_EBTProcessingFeeCalculation.Value
        End If
        If Not (m_EBTCardCalculation Is Nothing) Then
            InvoiceGrandTotal += m_EBTCardCalculation.Value
        End If
        ' Both the adjustment object and its Amount must be present; a zero Amount passes this
        ' check and adds nothing.
        If Not Me.EBCIInvoiceAdjustment Is Nothing AndAlso (Not Me.EBCIInvoiceAdjustment.Amount Is Nothing) Then
            InvoiceGrandTotal += Me.EBCIInvoiceAdjustment.Amount.Value
        End If

        Me.GrandTotal = String.Format("{0:C}", InvoiceGrandTotal)

    End Sub

    ''' <summary>
    ''' IsPageLoading is set before the task is scheduled so the view shows loading at once. Reload
    ''' False is used after a settings change or an adjustment, reusing the fetched counts and food
    ''' values.
    ''' </summary>
    Private Sub InvoiceCalculations(Optional Reload As Boolean = True)
        IsPageLoading = True
        m_ReloadEBCIFromService = Reload
        StartAsynchronousTasks(New Action() {New Action(AddressOf AsyncInvoiceCalculations)})
    End Sub

#End Region 'Methods

#Region " Properties "
    Public Property EBCIReport As ReportViewerControl
        Get
            Return m_EBCIReport
        End Get
        Set(ByVal value As ReportViewerControl)
            m_EBCIReport = value
            RaisePropertyChanged("EBCIReport")
        End Set
    End Property

    Public Property EBCIHeader As String
        Get
            Return m_EBCIHeader
        End Get
        Set(ByVal value As String)
            m_EBCIHeader = value
            RaisePropertyChanged("EBCIHeader")
        End Set
    End Property

    Public Property PaidInvoice As Nullable(Of Boolean)
        Get
            Return m_PaidInvoice
        End Get
        Set(ByVal value As Boolean?)
            m_PaidInvoice = value
            RaisePropertyChanged("PaidInvoice")
        End Set
    End Property

    Public Property StateAgencies As ObservableCollection(Of StateAgency)
        Get
            Return m_StateAgencies
        End Get
        Set(ByVal value As ObservableCollection(Of StateAgency))
            m_StateAgencies = value
        End Set
    End Property

    ''' <summary>
    ''' The getter falls back to the first agency, so it yields a value whenever the list is not
    ''' empty. Setting Nothing skips recalculation, and the getter then reports the first agency
    ''' again.
    ''' </summary>
    Public Property SelectedStateAgency() As StateAgency
        Get
            If m_SelectedStateAgency IsNot Nothing Then
                Return m_SelectedStateAgency
            Else
                Return StateAgencies.FirstOrDefault
            End If
        End Get
        Set(ByVal value As StateAgency)
            m_SelectedStateAgency = value
            If Not m_SelectedStateAgency Is Nothing Then
                ' Changing the agency changes the service query, so a full reload is needed.
                InvoiceCalculations(Reload:=True)
                RaisePropertyChanged()
                PageIsDirty = True
            End If
            RaisePropertyChanged("SelectedStateAgency")
        End Set
    End Property

    Public Property PreviousInvoiceMonth As String
        Get
            Return m_PreviousInvoiceMonth
        End Get
        Set(ByVal value As String)
            m_PreviousInvoiceMonth = value
            RaisePropertyChanged("PreviousInvoiceMonth")
        End Set
    End Property

    Public Property InvoiceMonths As List(Of Model.ParticipationMonth)
        Get
            Return m_InvoiceMonths
        End Get
        Set(ByVal value As List(Of Model.ParticipationMonth))
            m_InvoiceMonths = value
            RaisePropertyChanged("InvoiceMonths")
        End Set
    End Property

    ''' <summary>
    ''' Reading the getter with nothing stored sets IsMonthToCloseSelected, and that setter also
    ''' marks the page dirty.
    ''' </summary>
    Public Property SelectedInvoiceMonth() As Model.ParticipationMonth
        Get
            If m_SelectedInvoiceMonth IsNot Nothing Then
                Return m_SelectedInvoiceMonth
            Else
                IsMonthToCloseSelected = True
                Return InvoiceMonths.FirstOrDefault
            End If
        End Get
        Set(ByVal value As Model.ParticipationMonth)
            m_SelectedInvoiceMonth = value
            IsValidationErrorSummaryVisible = False
            ' This goes through the getter, so after assigning Nothing the check still finds the
            ' newest month. The Else branch runs only when InvoiceMonths is empty too.
            If Not SelectedInvoiceMonth Is Nothing Then
                InvoiceCalculations(Reload:=True)
                RaisePropertyChanged()
                IsMonthToCloseSelected = True
                PageIsDirty = True
            Else
                IsMonthToCloseSelected = False
            End If

            RaisePropertyChanged("SelectedInvoiceMonth")
        End Set
    End Property

    ''' <summary>
    ''' This and the other display setters mark the page dirty. Every calculation pass writes them,
    ''' so the page stays dirty until a generate clears it.
    ''' </summary>
    Public Property RedeemedFoodCost As String
        Get
            Return m_RedeemedFoodCost
        End Get
        Set(ByVal value As String)
            m_RedeemedFoodCost = value
            PageIsDirty = True
            RaisePropertyChanged("RedeemedFoodCost")
        End Set
    End Property

    Public Property ConfigRequirementsEBCI As ConfigRequirementsEBCI
        Get
            Return m_ConfigRequirementsEBCI
        End Get
        Set(value As ConfigRequirementsEBCI)
            m_ConfigRequirementsEBCI = value
            RaisePropertyChanged("ConfigRequirementsEBCI")
        End Set
    End Property

    Public Property EBCIInvoiceAdjustment As EBCIInvoiceAdjustment
        Get
            Return m_EBCIInvoiceAdjustment
        End Get
        Set(value As EBCIInvoiceAdjustment)
            m_EBCIInvoiceAdjustment = value
            RaisePropertyChanged("EBCIInvoiceAdjustment")
        End Set
    End Property
    ''' <summary>
    ''' A read-only value derived from EBCIInvoiceAdjustment; it raises no change itself, so callers
    ''' raise InvoiceAdjustmentAmount after the adjustment changes.
    ''' </summary>
    Public ReadOnly Property InvoiceAdjustmentAmount As String
        Get
            If Not Me.EBCIInvoiceAdjustment Is Nothing AndAlso (Not Me.EBCIInvoiceAdjustment.Amount Is Nothing) Then
                Return String.Format("{0:C}", m_EBCIInvoiceAdjustment.Amount.Value)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string only when there is no adjustment object; otherwise it passes Reason
    ''' through as is.
    ''' </summary>
    Public ReadOnly Property InvoiceAdjustmentReason As String
        Get
            If Not Me.EBCIInvoiceAdjustment Is Nothing Then
                Return Me.EBCIInvoiceAdjustment.Reason
            Else
                Return ""
            End If

        End Get
    End Property
    ''' <summary>
    ''' True only for a present, nonzero amount, matching the check that decides whether the
    ''' adjustment is saved.
    ''' </summary>
    Public ReadOnly Property IsInvoiceAdjustmentVisible As Boolean
        Get
            If Me.EBCIInvoiceAdjustment Is Nothing OrElse Me.EBCIInvoiceAdjustment.Amount Is Nothing Then
                Return False
            End If
            Return Me.EBCIInvoiceAdjustment.Amount.Value <> 0
        End Get
    End Property
    Public Property RebatesReceived As String
        Get
            Return m_RebatesReceived
        End Get
        Set(ByVal value As String)
            m_RebatesReceived = value
            PageIsDirty = True
            RaisePropertyChanged("RebatesReceived")
        End Set
    End Property

    Public Property TotalFoodCost As String
        Get
            Return m_TotalFoodCost
        End Get
        Set(ByVal value As String)
            m_TotalFoodCost = value
            PageIsDirty = True
            RaisePropertyChanged("TotalFoodCost")
        End Set
    End Property

    Public Property HouseholdCount As Int32
        Get
            Return m_HouseholdCount
        End Get
        Set(ByVal value As Int32)
            m_HouseholdCount = value
            PageIsDirty = True
            RaisePropertyChanged("HouseholdCount")
        End Set
    End Property

    Public Property EBTProcessingFees As String
        Get
            Return m_EBTProcessingFees
        End Get
        Set(ByVal value As String)
            m_EBTProcessingFees = value
            PageIsDirty = True
            RaisePropertyChanged("EBTProcessingFees")
        End Set
    End Property

    Public Property TotalEBTProcessingFees As String
        Get
            Return m_TotalEBTProcessingFees
        End Get
        Set(ByVal value As String)
            m_TotalEBTProcessingFees = value
            PageIsDirty = True
            RaisePropertyChanged("TotalEBTProcessingFees")
        End Set
    End Property

    Public Property CostPerEBTCard As String
        Get
            Return m_CostPerEBTCard
        End Get
        Set(ByVal value As String)
            m_CostPerEBTCard = value
            PageIsDirty = True
            RaisePropertyChanged("CostPerEBTCard")
        End Set
    End Property

    Public Property EBTCardCount As Int32
        Get
            Return m_EBTCardCount
        End Get
        Set(ByVal value As Int32)
            m_EBTCardCount = value
            PageIsDirty = True
            RaisePropertyChanged("EBTCardCount")
        End Set
    End Property

    Public Property TotalEBTCardCost As String
        Get
            Return m_TotalEBTCardCost
        End Get
        Set(ByVal value As String)
            m_TotalEBTCardCost = value
            PageIsDirty = True
            RaisePropertyChanged("TotalEBTCardCost")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other display values, this setter leaves PageIsDirty untouched.
    ''' </summary>
    Public Property GrandTotal As String
        Get
            Return m_GrandTotal
        End Get
        Set(ByVal value As String)
            m_GrandTotal = value
            RaisePropertyChanged("GrandTotal")
        End Set
    End Property

    ''' <summary>
    ''' Every assignment marks the page dirty, including the implicit one from the
    ''' SelectedInvoiceMonth getter.
    ''' </summary>
    Public Property IsMonthToCloseSelected() As Boolean
        Get
            Return m_IsMonthToCloseSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsMonthToCloseSelected = value
            PageIsDirty = True
            RaisePropertyChanged("IsMonthToCloseSelected")
        End Set
    End Property

#End Region 'Properties

    ''' <summary>
    ''' Validates first, then saves the records in dependency order, opens the report and resets the
    ''' per-invoice state. A failed validation saves nothing and only shows the error summary.
    ''' </summary>
    Private Sub OnGenerateEBCI(ByVal obj As Object)
        ClearAllValidationErrors()
        Validate()
        If IsValid Then
            'do not post $0 EBTs
            'accounts for negative numbers, only accounts for the zero case
            Dim redeemfoodcostCalc As Decimal = If(m_RedeemedFoodCalculation.HasValue, m_RedeemedFoodCalculation.Value, Decimal.Zero)
            ' Missing values count as zero, the same as in Validate, so the posted amount matches
            ' the total that was validated.
            Dim ebtfeecalc As Decimal = If(m_EBTProcessingFeeCalculation.HasValue, m_EBTProcessingFeeCalculation.Value, Decimal.Zero)
            Dim ebtcardcalc As Decimal = If(m_EBTCardCalculation.HasValue, m_EBTCardCalculation.Value, Decimal.Zero)

            ' Resolves the fiscal year of the selected month; the lookup below uses its ID.
            Dim fyRecord As Model.FiscalYear = Model.FiscalYear.GetFiscalYearByParticipationMonth(SelectedInvoiceMonth.ID, Model.YearTypeEnum.Fiscal)

            Dim StateLevelInfo As Model.LevelInfo = Model.LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(fyRecord.ID, 1)

            ' Stopping here, before any Save call, leaves no partial records when the chart of
            ' accounts has no entry for the year.
            If StateLevelInfo Is Nothing Then
                'you cannot add a Fiscal year that does not exist in the Chart of Accounts
                Me.MessageBoxVM.Show(StringTable.Finance.EBCI.InformationMessages.NoChartofAccounts, "No Chart of Accounts", MessageBoxButton.OK, MessageBoxImage.Information, Nothing)
                Exit Sub
            End If
            ' The posted amount is food, fees and cards only; the adjustment is not included here
            ' and is saved separately against the invoice.
            m_StateAccountingPreTransaction.AccountingPreTransactionCategoryID = 5
            m_StateAccountingPreTransaction.Name = "EBCI Invoice"
            m_StateAccountingPreTransaction.LevelInfoID = StateLevelInfo.ID
            m_StateAccountingPreTransaction.Amount = redeemfoodcostCalc + ebtfeecalc + ebtcardcalc
            m_StateAccountingPreTransaction.StartDate = Tormevo.Model.TormevoDate.Today.Date
            ' Save returns the new ID, which is stored back because the invoice record links to
            ' it.
            m_StateAccountingPreTransaction.ID = m_StateAccountingPreTransaction.Save()

            m_StateAgencyInvoice.StateAccountingPreTransactionID = m_StateAccountingPreTransaction.ID
            m_StateAgencyInvoice.StateAgencyID = SelectedStateAgency.ID
            ' The month's Description is converted with CDate, so it must be text that CDate can
            ' parse as a date under the current culture.
            m_StateAgencyInvoice.LastRedemptionDate = CDate(SelectedInvoiceMonth.Description)
            m_StateAgencyInvoice.IsPaid = PaidInvoice
            m_StateAgencyInvoice.IsEBT = True
            ' The returned invoice ID is needed by the adjustment and settings saves that follow.
            m_StateAgencyInvoice.ID = m_StateAgencyInvoice.SaveOrUpdateStateAgencyInvoice()
            m_DayAfterEndDateOfLastInvoice = m_StateAgencyInvoice.LastRedemptionDate.AddMonths(1)
            'update adjustment amount
            If Not (Me.EBCIInvoiceAdjustment Is Nothing) AndAlso Not (Me.EBCIInvoiceAdjustment.Amount Is Nothing) AndAlso (Me.EBCIInvoiceAdjustment.Amount <> 0) Then
                ' Saved only for a nonzero amount, the same rule that IsInvoiceAdjustmentVisible
                ' uses.
                Me.EBCIInvoiceAdjustment.SaveAdjustment(m_StateAgencyInvoice.ID)

            End If

            ' Only the EBT fee and card cost come from config, with missing rates stored as zero;
            ' the other fee and check-stock fields are set to zero or Nothing.
            If (m_StateAgencyInvoiceSetting Is Nothing) Then m_StateAgencyInvoiceSetting = New StateAgencyInvoiceSetting()
            m_StateAgencyInvoiceSetting.StateAgencyInvoiceID = m_StateAgencyInvoice.ID
            m_StateAgencyInvoiceSetting.PerItemFeeChargedByNC = Decimal.Zero
            m_StateAgencyInvoiceSetting.BankProcessingFeePerItem = Decimal.Zero
            m_StateAgencyInvoiceSetting.CheckStock = Nothing
            m_StateAgencyInvoiceSetting.CostPerBoxOfCheckStock = Decimal.Zero
            m_StateAgencyInvoiceSetting.EBTFeePerMonth = If(Me.ConfigRequirementsEBCI.EBTFeePerHouseholdPerMonth Is Nothing, Decimal.Zero, Me.ConfigRequirementsEBCI.EBTFeePerHouseholdPerMonth.Value)
            m_StateAgencyInvoiceSetting.CostPerEBTCard = If(Me.ConfigRequirementsEBCI.CostPerEBTCard Is Nothing, Decimal.Zero, Me.ConfigRequirementsEBCI.CostPerEBTCard.Value)
            m_StateAgencyInvoiceSetting.Save(Nothing)

            PageIsDirty = False
            ' Must run before the adjustment object is replaced below, because the report's
            ' TotalAdjustment parameter reads the current adjustment.
            GenerateEBCIReport()
            ' The label now shows the month just invoiced.
            PreviousInvoiceMonth = m_StateAgencyInvoice.LastRedemptionDate.ToString("MMMM yyyy")
            ' Fresh objects make the next generate create new records instead of reusing the saved
            ' ones.
            m_StateAccountingPreTransaction = New StateAccountingPreTransaction
            m_StateAgencyInvoice = New StateAgencyInvoice
            m_EBCIInvoiceAdjustment = New EBCIInvoiceAdjustment
            ' The derived adjustment properties are refreshed by hand because they have no setters
            ' of their own.
            RaisePropertyChanged("InvoiceAdjustmentAmount")
            RaisePropertyChanged("InvoiceAdjustmentReason")
            RaisePropertyChanged("IsInvoiceAdjustmentVisible")
            ' The adjustment is now empty, so the grand total drops by its amount. The food, fee
            ' and card values from this month remain.
            CalculateGrandTotal()

        Else
            ' Shows the errors that Validate added.
            IsValidationErrorSummaryVisible = True
        End If

    End Sub


    ''' <summary>
    ''' Finds the report definition by a case-insensitive name match. SingleOrDefault throws if more
    ''' than one report matches, and the Catch below turns that into a status message.
    ''' </summary>
    Private Sub GenerateEBCIReport()
        Try
            '-- Replace report control
            Dim rpt As Reports = (From _RL In ReportsMaintenance.Reports Where _RL.Name.ToLower() = Reports.ReportName.State_Level_EBT_EBCI_Report.StringValue.ToLower).SingleOrDefault

            'If report is found 
            If rpt IsNot Nothing Then
                'Get state id 
                Dim StateID As Integer
                ' Reads the SelectedStateAgency getter, so the fallback agency is used when none
                ' was chosen.
                StateID = SelectedStateAgency.ID

                'Period Object
                Dim CurrentMonth As New GenerateInvoiceEBCI.CalculateOutlaysAndParticipationData(SelectedInvoiceMonth, SelectedStateAgency.ID, m_MonthlyFoodBreakdown)

                'Set the parameters for the report
                Dim rptParams As New ReportParameters()

                ' Monetary values from the calculation use the default Decimal ToString under the
                ' current culture.
                rptParams.Add("pReportID", rpt.ID.ToString())        'Report ID (needed for package selection)
                rptParams.Add("pStateID", StateID.ToString())
                rptParams.Add("State", StateID.ToString())               'Specific state, needed for the db function
                rptParams.Add("BillingMonth", SelectedInvoiceMonth.Description)
                rptParams.Add("StateAgencyName", SelectedStateAgency.StateAgencyName)
                rptParams.Add("RedeemedFoodCost", m_RedeemedFoodCostRptParam.ToString())
                rptParams.Add("RebatesBilled", m_RebatesBilledRptParam.ToString())
                ' Reads the adjustment before OnGenerateEBCI replaces it; a missing amount is sent
                ' as zero.
                rptParams.Add("TotalAdjustment", (If(Me.EBCIInvoiceAdjustment.Amount.HasValue, Me.EBCIInvoiceAdjustment.Amount.Value, Decimal.Zero)).ToString())
                rptParams.Add("SubTotalFICost", m_SubTotalFICostRptParam.ToString())
                rptParams.Add("SubTotalCheckStockCost", m_CheckStockCostRptParam.ToString())

                ' Outlays use a fixed two-decimal pattern, unlike the monetary values above.
                rptParams.Add("ActualOutlaysNextMonth", CurrentMonth.FoodOutlaysForNextMonth.ToString("0.00"))
                rptParams.Add("ActualOutlaysCurrentMonth", CurrentMonth.FoodOutlaysForCurrentMonth.ToString("0.00"))
                rptParams.Add("ActualOutlaysFirstMonth", CurrentMonth.FoodOutlaysForFirstMonth.ToString("0.00"))
                rptParams.Add("ActualOutlaysSecondMonth", CurrentMonth.FoodOutlaysForSecondMonth.ToString("0.00"))
                rptParams.Add("ActualOutlaysThirdMonth", CurrentMonth.FoodOutlaysForThirdMonth.ToString("0.00"))
                rptParams.Add("ActualOutlaysFourthMonth", CurrentMonth.FoodOutlaysForFourthMonth.ToString("0.00"))

                rptParams.Add("PregnantPartCountForFirstMonth", CurrentMonth.PregnantWomenPartCountForFirstMonth.ToString())
                rptParams.Add("PregnantPartCountForSecondMonth", CurrentMonth.PregnantWomenPartCountForSecondMonth.ToString())
                rptParams.Add("PregnantPartCountForCurrentMonth", CurrentMonth.PregnantWomenPartCountForCurrentMonth.ToString())

                rptParams.Add("FullyBFPartCountForFirstMonth", CurrentMonth.FullyBFWomenPartCountForFirstMonth.ToString())
                rptParams.Add("FullyBFPartCountForSecondMonth", CurrentMonth.FullyBFWomenPartCountForSecondMonth.ToString())
                rptParams.Add("FullyBFPartCountForCurrentMonth", CurrentMonth.FullyBFWomenPartCountForCurrentMonth.ToString())

                rptParams.Add("PartiallyBFPartCountForFirstMonth", CurrentMonth.PartiallyBFWomenPartCountForFirstMonth.ToString())
                rptParams.Add("PartiallyBFPartCountForSecondMonth", CurrentMonth.PartiallyBFWomenPartCountForSecondMonth.ToString())
                rptParams.Add("PartiallyBFPartCountForCurrentMonth", CurrentMonth.PartiallyBFWomenPartCountForCurrentMonth.ToString())

                rptParams.Add("PostPartumPartCountForFirstMonth", CurrentMonth.PostPartumWomenPartCountForFirstMonth.ToString())
                rptParams.Add("PostPartumPartCountForSecondMonth", CurrentMonth.PostPartumWomenPartCountForSecondMonth.ToString())
                rptParams.Add("PostPartumPartCountForCurrentMonth", CurrentMonth.PostPartumWomenPartCountForCurrentMonth.ToString())

                rptParams.Add("InfantsFBFPartCountForFirstMonth", CurrentMonth.InfantsFullyBreastfedPartCountForFirstMonth.ToString())
                rptParams.Add("InfantsFBFPartCountForSecondMonth", CurrentMonth.InfantsFullyBreastfedPartCountForSecondMonth.ToString())
                rptParams.Add("InfantsFBFPartCountForCurrentMonth", CurrentMonth.InfantsFullyBreastfedPartCountForCurrentMonth.ToString())

                rptParams.Add("InfantsPBFPartCountForFirstMonth", CurrentMonth.InfantsPartiallyBreastfedPartCountForFirstMonth.ToString())
                rptParams.Add("InfantsPBFPartCountForSecondMonth", CurrentMonth.InfantsPartiallyBreastfedPartCountForSecondMonth.ToString())
                rptParams.Add("InfantsPBFPartCountForCurrentMonth", CurrentMonth.InfantsPartiallyBreastfedPartCountForCurrentMonth.ToString())

                rptParams.Add("InfantsFullyFormulaFedPartCountForFirstMonth", CurrentMonth.InfantsFullyFormulaFedPartCountForFirstMonth.ToString())
                rptParams.Add("InfantsFullyFormulaFedPartCountForSecondMonth", CurrentMonth.InfantsFullyFormulaFedPartCountForSecondMonth.ToString())
                rptParams.Add("InfantsFullyFormulaFedPartCountForCurrentMonth", CurrentMonth.InfantsFullyFormulaFedPartCountForCurrentMonth.ToString())

                rptParams.Add("ChildrenPartCountForFirstMonth", CurrentMonth.ChildrenPartCountForFirstMonth.ToString())
                rptParams.Add("ChildrenPartCountForSecondMonth", CurrentMonth.ChildrenPartCountForSecondMonth.ToString())
                rptParams.Add("ChildrenPartCountForCurrentMonth", CurrentMonth.ChildrenPartCountForCurrentMonth.ToString())

                ' The start date is passed with the default DateTime formatting of the current
                ' culture.
                rptParams.Add("CurrentMonthStartDate", CurrentMonth.CurrentMonth.StartDate.ToString())
                rptParams.Add("IsEBT", True.ToString())
                '-- Instantiate this class here.
                Dim retControl As New ReportViewerControl(rptParams.ReportParameterList, String.Empty)
                ' The report opens in an external window; the EBCIReport property is only notified
                ' here.
                retControl.OpenIEWindow()  'Display on browser - 29492
                RaisePropertyChanged("EBCIReport")
                PageIsDirty = False
                ' The save-success message is posted only on this path. If the report is missing
                ' or fails after the records are saved, only the report message appears.
                PostStatusMessage(StringTable.Finance.EBCI.InformationMessages.SaveSuccess, Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
            Else
                PostStatusMessage("Report not found")
            End If
        Catch ex As Exception
            PostStatusMessage("Report Server Error: " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Hands the shared message box to the settings popup before showing it. A later UpdateValues
    ''' event reaches UpdateValuesCalculation through the constructor subscription.
    ''' </summary>
    Private Sub OnSettings(ByVal obj As Object)
        ClearAllValidationErrors()
        Me.ConfigRequirementsEBCI.MessageBoxVM = Me.MessageBoxVM
        Me.ConfigRequirementsEBCI.AppPermissionCode = 50001
        'Show warning message if user is accessing settings screen from invoice screen
        Me.ConfigRequirementsEBCI.ShowPopup = True
    End Sub
    Private Sub OnCancel(ByVal obj As Object)
        ' Navigation back is requested by publishing the event with no payload.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Reload False keeps the fetched food values and counts and only reapplies the config rates.
    ''' </summary>
    Private Sub UpdateValuesCalculation()
        PostStatusMessage(StringTable.Finance.EBCI.InformationMessages.ConfigRequirementsSaved, Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        InvoiceCalculations(Reload:=False)
    End Sub

    ''' <summary>
    ''' Removing the handler before adding it keeps a single subscription when the command runs more
    ''' than once. It also attaches to the current adjustment object, which is replaced after each
    ''' generate.
    ''' </summary>
    Private Sub OnAddAdjustment(ByVal Obj As Object)
        RaisePropertyChanged("EBCIInvoiceAdjustment")
        Me.EBCIInvoiceAdjustment.ShowPopup = True
        Me.EBCIInvoiceAdjustment.MessageBoxVM = Me.MessageBoxVM
        ' Subscribe to EBCIInvoiceAdjustment's CancelAdjustment event
        RemoveHandler Me.EBCIInvoiceAdjustment.CancelAdjustment, AddressOf OnCancelAdjustment
        AddHandler Me.EBCIInvoiceAdjustment.CancelAdjustment, AddressOf OnCancelAdjustment
    End Sub

    ''' <summary>
    ''' Runs whenever the adjustment raises CancelAdjustment. It refreshes the derived adjustment
    ''' properties, recomputes without a reload so the grand total picks up the current amount, and
    ''' posts the adjustment message.
    ''' </summary>
    Private Sub OnCancelAdjustment()
        RaisePropertyChanged("InvoiceAdjustmentAmount")
        RaisePropertyChanged("InvoiceAdjustmentReason")
        RaisePropertyChanged("IsInvoiceAdjustmentVisible")
        InvoiceCalculations(Reload:=False)
        PostStatusMessage(StringTable.Finance.EBCI.InformationMessages.AdjustmentSuccess, Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        PageIsDirty = True
    End Sub

#Region "Command Properties"

    ''' <summary>
    ''' Property to add adjustment
    ''' </summary>
    Public ReadOnly Property AddAdjustmentCommand() As ICommand
        Get
            ' A new RelayCommand is created on each read.
            Return New RelayCommand(AddressOf OnAddAdjustment)
        End Get
    End Property
    Public ReadOnly Property GenerateEBCICommand As ICommand
        Get
            ' Generating is allowed only while the page is not read-only.
            Return New RelayCommand(AddressOf OnGenerateEBCI, Function() Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property SettingsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSettings)
        End Get
    End Property
    Public ReadOnly Property OnCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region


#Region "Validation"
    ''' <summary>
    ''' Blocks only an exact zero total of food, fees and cards; a negative total passes. The
    ''' adjustment is not counted. Example: no service data and missing rates give 0 + 0 + 0, which
    ''' is rejected. OnGenerateEBCI clears earlier errors before calling this.
    ''' </summary>
    Private Sub Validate()
        IsValidationErrorSummaryVisible = False
        Dim redeemfoodcostCalc As Decimal = If(m_RedeemedFoodCalculation.HasValue, m_RedeemedFoodCalculation.Value, Decimal.Zero)
        Dim ebtfeecalc As Decimal = If(m_EBTProcessingFeeCalculation.HasValue, m_EBTProcessingFeeCalculation.Value, Decimal.Zero)
        Dim ebtcardcalc As Decimal = If(m_EBTCardCalculation.HasValue, m_EBTCardCalculation.Value, Decimal.Zero)

        Dim totalEBCI_EBT As Decimal = redeemfoodcostCalc + ebtfeecalc + ebtcardcalc
        If totalEBCI_EBT = 0 Then
            AddValidationError("", StringTable.Finance.EBCI.ValidationMessages.NoDataGenerated, MessageType.Erratum)
        End If
    End Sub
#End Region
End Class
