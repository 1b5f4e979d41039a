' Drives a screen that works out a monthly invoice total for a chosen state agency and month,
' saves it as a set of accounting records, and opens a report for it. Initialize fills the agency
' and month lists and finds where the last saved invoice ended, then InvoiceCalculations hands
' AsyncInvoiceCalculations to the base class to fill the display strings and the nullable
' calculation fields. Changing the agency or month, saving settings, or closing the adjustment
' popup reruns that calculation. OnGenerateEBCI reads the same calculation fields to save the
' records. GenerateEBCIReport then builds report parameters, partly through the nested
' CalculateOutlaysAndParticipationData class.
Imports Tormevo.Model

Public Class GenerateInvoiceEBCI
	Inherits ViewModelBase

#Region " Members "

	''' <summary>
	''' The permission codes the screen hands to its popups. The settings popup is secured by 50001, as the
	''' EBT invoice screen secures the same popup.
	''' </summary>
	Private Shadows Enum AppPermissionCode
		ViewConfigRequirementsEBCI = 50001
	End Enum

	''' <summary>
	''' Created on the first successful save and reused by later saves on this screen, so each later
	''' save overwrites its properties before calling Save again.
	''' </summary>
	Private m_StateAgencyInvoiceSetting As StateAgencyInvoiceSetting
	''' <summary>
	''' The instance whose UpdateValues event the constructor wires up; it supplies the fee, check
	''' stock count and cost per box used in the calculation and saved with each invoice.
	''' </summary>
	Private m_ConfigRequirementsEBCI As ConfigRequirementsEBCI = New ConfigRequirementsEBCI(False)
	''' <summary>
	''' Holds the optional adjustment added through the popup; its Amount is added to the grand
	''' total and saved separately after the invoice gets an ID.
	''' </summary>
	Private m_EBCIInvoiceAdjustment As EBCIInvoiceAdjustment = New EBCIInvoiceAdjustment

	Private m_PreviousInvoiceMonth As String

	Private m_RedeemedFoodCost As String
	Private m_RebatesReceived As String
	Private m_TotalFoodCost As String
	Private m_FoodInstrumentNumber As Integer
	Private m_FoodInstruments As List(Of FoodInstrument)
	Private m_BankProcessingFees As String
	Private m_TotalFoodInstrument As String
	Private m_CheckStockCost As String

	Private m_StateAgencies As ObjectModel.ObservableCollection(Of StateAgency) = New ObjectModel.ObservableCollection(Of StateAgency)
	Private m_SelectedStateAgency As StateAgency
	Private m_CheckStockNumber As Integer
	Private m_TotalCheckStock As String
	''' <summary>
	''' Nullable raw totals behind the display strings; Nothing means the part has not been computed
	''' or its inputs were missing, and every consumer treats Nothing as zero.
	''' </summary>
	Private m_RedeemedFoodCalculation As Nullable(Of Decimal)
	Private m_foodInstrumentCalculation As Nullable(Of Decimal)
	Private m_CheckStockCalculation As Nullable(Of Decimal)
	Private m_GrandTotal As String
	''' <summary>
	''' Filled and saved by OnGenerateEBCI, then replaced with a new instance so the next save makes
	''' a new record rather than reusing the old one.
	''' </summary>
	Private m_StateAccountingPreTransaction As New StateAccountingPreTransaction
	Private m_StateAgencyInvoice As New StateAgencyInvoice

	Private m_IsMonthToCloseSelected As Boolean
	Private m_InvoiceMonths As List(Of ParticipationMonth)
	Private m_SelectedInvoiceMonth As ParticipationMonth
	Private m_PaidInvoice As Boolean?
	Private m_EBCIHeader As String

	''' <summary>
	''' Start of the date range passed to the calculation service: one month after the last
	''' invoice's redemption date, or Date.MinValue when no invoice exists yet.
	''' </summary>
	Private m_DayAfterEndDateOfLastInvoice As Date

	Private m_EBCIReport As ReportViewerControl

	'Report Paramters
	Private m_RedeemedFoodCostRptParam As Decimal
	Private m_RebatesBilledRptParam As Decimal
	Private m_SubTotalFICostRptParam As Decimal
	Private m_CheckStockCostRptParam As Decimal
	''' <summary>
	''' Set only when the calculation reloads from the service; the report's outlay figures are
	''' taken from it.
	''' </summary>
	Private m_MonthlyFoodBreakdown As List(Of FoodInstrumentCostByMonth)
	''' <summary>
	''' Set by InvoiceCalculations before the background work starts and read by
	''' AsyncInvoiceCalculations to decide whether the food cost figures are fetched again.
	''' </summary>
	Private m_ReloadEBCIFromService As Boolean


	''' <summary>
	''' Wires the settings popup's save event before loading, so a settings change recalculates the
	''' page.
	''' </summary>
	Sub New()

		' Only the object created with the field is wired here; an object later assigned through
		' ConfigRequirementsEBCI would not trigger a recalculation.
		AddHandler m_ConfigRequirementsEBCI.UpdateValues, AddressOf UpdateValuesCalculation
		EBCIHeader = StringTable.Finance.EBCI.InformationMessages.Header

		'call initialization 
		Initialize()
	End Sub

	''' <summary>
	''' Order matters: the agency and month lists must be filled and the start date of the range set
	''' before InvoiceCalculations runs, because the calculation reads SelectedStateAgency,
	''' SelectedInvoiceMonth and m_DayAfterEndDateOfLastInvoice.
	''' </summary>
	Private Sub Initialize()

		'MessageBoxVM
		Me.MessageBoxVM = New MessageBoxVM

		'Populate State Agency drop down 
		Dim StateAgencies1 As IList(Of StateAgency) = Model.Clinic.GetAllStateAgencies
		' Highest ID first; because SelectedStateAgency falls back to the first item, the agency
		' with the highest ID is the default selection.
		For Each sa As StateAgency In StateAgencies1.OrderByDescending(Function(o) o.ID)
			StateAgencies.Add(sa)
		Next

		'Get all participation months
		InvoiceMonths = (From f In ParticipationMonth.GetInRange(CType("1/1/2013", Date), TormevoDate.Today.AddMonths(-1)) Order By f.StartDate Descending).ToList
		' The False argument is passed through as shown; the returned invoice only sets the label
		' text and the start of the next calculation range.
		Dim PastInvoice As StateAgencyInvoice = StateAgencyInvoice.GetLastStateAgencyInvoiceTransaction(False)
		If PastInvoice IsNot Nothing Then
			PreviousInvoiceMonth = PastInvoice.LastRedemptionDate.ToString("MMMM yyyy")
			' AddMonths(1) moves the start of the next range forward by one month from the last
			' redemption date, so the first of a month becomes the first of the following month.
			m_DayAfterEndDateOfLastInvoice = PastInvoice.LastRedemptionDate.AddMonths(1)
		Else
			PreviousInvoiceMonth = "No Previous Month"
			' With Date.MinValue the range sent to the service has no lower limit, so the first
			' invoice covers everything up to the selected month's end.
			m_DayAfterEndDateOfLastInvoice = Date.MinValue
		End If
		' Uses the default Reload of True, so the food cost figures are fetched from the service
		' on first load.
		InvoiceCalculations()
	End Sub

#End Region ' Members

#Region " Load Page - Invoice Calculatons "

	''' <summary>
	''' Computes three parts and a grand total. Food cost is redeemed cost minus rebates. Food
	''' instrument cost is the fee times the instrument count. Check stock cost is the cost per box
	''' times the box count. Example: redeemed 1000 and rebates 200 give 800; a 0.05 fee times 300
	''' instruments gives 15; 40 per box times 2 boxes gives 80; with an adjustment of -10 the grand
	''' total is 885.
	''' </summary>
	Private Sub AsyncInvoiceCalculations()

		' When False, the food cost fields and report parameters keep the values from the last
		' reload, and only the config-dependent lines and the adjustment are recomputed.
		If m_ReloadEBCIFromService Then

			Dim agencyCalculations As EBCICalculationResult
			' The range runs from the day stored after the last invoice to the end of the selected
			' month, for the selected agency; both selections fall back to the first list item
			' when nothing was picked.
			agencyCalculations = EBCICalculationResult.GetEBCICalculationResult(m_DayAfterEndDateOfLastInvoice, SelectedInvoiceMonth.EndDate, SelectedStateAgency.ID, SelectedInvoiceMonth.ID)

			'Food Cost Calculations
			RedeemedFoodCost = String.Format("{0:C}", agencyCalculations.RedeemedFoodCost)
			RebatesReceived = String.Format("{0:C}", agencyCalculations.RebatesInvoiceCost)
			TotalFoodCost = String.Format("{0:C}", (agencyCalculations.RedeemedFoodCost - agencyCalculations.RebatesInvoiceCost))
			' The unformatted value is kept apart from the currency string so later sums don't
			' parse display text.
			m_RedeemedFoodCalculation = agencyCalculations.RedeemedFoodCost - agencyCalculations.RebatesInvoiceCost
			FoodInstrumentNumber = agencyCalculations.FoodInstrumentCount
			'Report Paramters
			m_RedeemedFoodCostRptParam = agencyCalculations.RedeemedFoodCost
			m_RebatesBilledRptParam = agencyCalculations.RebatesInvoiceCost
			' Kept for GenerateEBCIReport, which splits it into per-month outlays.
			m_MonthlyFoodBreakdown = agencyCalculations.MonthlyFoodBreakdown

		End If

		'Food Instrument Cost
		BankProcessingFees = String.Format("{0:C3}", ConfigRequirementsEBCI.BankProcessingFee)
		' The fee is nullable: if it is Nothing the product is Nothing, String.Format gives an
		' empty string, and the total counts the part as zero. The fee itself is shown with three
		' decimals, while totals use two.
		TotalFoodInstrument = String.Format("{0:C}", (ConfigRequirementsEBCI.BankProcessingFee * FoodInstrumentNumber))
		m_foodInstrumentCalculation = (ConfigRequirementsEBCI.BankProcessingFee * FoodInstrumentNumber)

		'CheckStock Calculations
		CheckStockNumber = ConfigRequirementsEBCI.CheckStock.GetValueOrDefault
		CheckStockCost = String.Format("{0:C5}", ConfigRequirementsEBCI.CostPerBoxCheckStock)
		TotalCheckStock = String.Format("{0:C}", (ConfigRequirementsEBCI.CostPerBoxCheckStock * CheckStockNumber))
		' The unrounded product is kept; the grand total adds these raw values, not the
		' two-decimal strings shown on screen.
		m_CheckStockCalculation = (ConfigRequirementsEBCI.CostPerBoxCheckStock * CheckStockNumber)

		'Report Paramters
		m_SubTotalFICostRptParam = If(m_foodInstrumentCalculation.HasValue, m_foodInstrumentCalculation.Value, Decimal.Zero)
		m_CheckStockCostRptParam = If(m_CheckStockCalculation.HasValue, m_CheckStockCalculation.Value, Decimal.Zero)

		'All Final Calculations
		Dim calc As Decimal = 0
		If m_RedeemedFoodCalculation.HasValue Then calc += CType(m_RedeemedFoodCalculation, Decimal)
		If m_foodInstrumentCalculation.HasValue Then calc += CType(m_foodInstrumentCalculation, Decimal)
		If m_CheckStockCalculation.HasValue Then calc += CType(m_CheckStockCalculation, Decimal)
		' The adjustment is included here, but OnGenerateEBCI leaves it out of the saved
		' transaction amount.
		If EBCIInvoiceAdjustment IsNot Nothing AndAlso EBCIInvoiceAdjustment.Amount.HasValue Then
			calc += EBCIInvoiceAdjustment.Amount
		End If
		' Formatted with two decimals.
		GrandTotal = String.Format("{0:C}", calc)

		'At the END of everything set flag back to false
		IsPageLoading = False

	End Sub

	''' <summary>
	''' Reload False is used when only settings or the adjustment changed, so the service isn't
	''' called again.
	''' </summary>
	Private Sub InvoiceCalculations(Optional ByVal Reload As Boolean = True)

		' set flag that page is busy
		IsPageLoading = True
		' Must be set before the task starts because the background method reads it instead of
		' taking a parameter.
		m_ReloadEBCIFromService = Reload
		StartAsynchronousTasks(AddressOf AsyncInvoiceCalculations)

	End Sub

#End Region ' Load Page - Invoice Calculatons

#Region " Public Properties "

	Public Property EBCIReport As ReportViewerControl
		Get
			Return m_EBCIReport
		End Get
		Set(value As ReportViewerControl)
			m_EBCIReport = value
			RaisePropertyChanged("EBCIReport")
		End Set
	End Property

	Public Property EBCIHeader As String
		Get
			Return m_EBCIHeader
		End Get
		Set(value As String)
			m_EBCIHeader = value
			RaisePropertyChanged("EBCIHeader")
		End Set
	End Property

	Public Property PaidInvoice As Boolean?
		Get
			Return m_PaidInvoice
		End Get
		Set(value As Boolean?)
			m_PaidInvoice = value
			RaisePropertyChanged("PaidInvoice")
		End Set
	End Property

	Public Property StateAgencies As ObjectModel.ObservableCollection(Of StateAgency)
		Get
			Return m_StateAgencies
		End Get
		Set(value As ObjectModel.ObservableCollection(Of StateAgency))
			m_StateAgencies = value
		End Set
	End Property

	''' <summary>
	''' The getter falls back to the first agency when none is chosen, so code reading it gets a
	''' value whenever the list is not empty.
	''' </summary>
	Public Property SelectedStateAgency As StateAgency
		Get
			Return If(m_SelectedStateAgency Is Nothing, StateAgencies.FirstOrDefault, m_SelectedStateAgency)
		End Get
		Set(value As StateAgency)

			'When the SelctedStateAgency is changeed, call InvoiceCalculations
			m_SelectedStateAgency = value
			' A Nothing value stores the field but skips the recalculation; the getter then
			' returns the first agency again.
			If m_SelectedStateAgency IsNot Nothing Then
				InvoiceCalculations()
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
		Set(value As String)
			m_PreviousInvoiceMonth = value
			RaisePropertyChanged("PreviousInvoiceMonth")
		End Set
	End Property

	Public Property InvoiceMonths As List(Of ParticipationMonth)
		Get
			Return m_InvoiceMonths
		End Get
		Set(value As List(Of ParticipationMonth))
			m_InvoiceMonths = value
			RaisePropertyChanged("InvoiceMonths")
		End Set
	End Property

	''' <summary>
	''' The getter falls back to the newest month and, as a side effect, marks a month as selected.
	''' </summary>
	Public Property SelectedInvoiceMonth As ParticipationMonth
		Get
			' Setting IsMonthToCloseSelected here also sets PageIsDirty, so just reading this
			' property while nothing is chosen marks the page dirty.
			If m_SelectedInvoiceMonth Is Nothing Then
				IsMonthToCloseSelected = True
				Return InvoiceMonths.FirstOrDefault
			Else
				Return m_SelectedInvoiceMonth
			End If
		End Get
		Set(value As ParticipationMonth)
			m_SelectedInvoiceMonth = value
			IsValidationErrorSummaryVisible = False
			' Reads through the getter, so even after setting Nothing this branch runs whenever
			' InvoiceMonths has items; the Else branch runs only when the list is empty.
			If SelectedInvoiceMonth IsNot Nothing Then
				InvoiceCalculations()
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
	''' Like most value setters below, it sets PageIsDirty, so every background recalculation leaves
	''' the page dirty until a save clears it.
	''' </summary>
	Public Property RedeemedFoodCost As String
		Get
			Return m_RedeemedFoodCost
		End Get
		Set(value As String)
			m_RedeemedFoodCost = value
			PageIsDirty = True
			RaisePropertyChanged("RedeemedFoodCost")
		End Set
	End Property

	''' <summary>
	''' Replacing the object here doesn't move the UpdateValues handler that the constructor
	''' attached.
	''' </summary>
	Public Property ConfigRequirementsEBCI As ConfigRequirementsEBCI
		Get
			Return m_ConfigRequirementsEBCI
		End Get
		Set(value As ConfigRequirementsEBCI)
			m_ConfigRequirementsEBCI = value
			RaisePropertyChanged("ConfigRequirementsEBCI")
		End Set
	End Property

	''' <summary>
	''' Assigning through this property raises only its own change notice; the three derived
	''' adjustment properties are refreshed by OnCancelAdjustment.
	''' </summary>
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
	''' Nothing when there is no amount, so the bound text is empty; otherwise two-decimal currency.
	''' </summary>
	Public ReadOnly Property InvoiceAdjustmentAmount As String
		Get
			If EBCIInvoiceAdjustment IsNot Nothing AndAlso EBCIInvoiceAdjustment.Amount.HasValue Then
				Return String.Format("{0:C}", m_EBCIInvoiceAdjustment.Amount.Value)
			End If
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Falls back to an empty string when no adjustment object exists.
	''' </summary>
	Public ReadOnly Property InvoiceAdjustmentReason As String
		Get
			If EBCIInvoiceAdjustment IsNot Nothing Then
				Return EBCIInvoiceAdjustment.Reason
			Else
				Return ""
			End If

		End Get
	End Property

	''' <summary>
	''' Hidden when the amount is missing or exactly zero, so an entered zero adjustment is not
	''' shown.
	''' </summary>
	Public ReadOnly Property IsInvoiceAdjustmentVisible As Boolean
		Get
			Return EBCIInvoiceAdjustment IsNot Nothing AndAlso EBCIInvoiceAdjustment.Amount.HasValue AndAlso
			 EBCIInvoiceAdjustment.Amount.Value <> 0
		End Get
	End Property

	Public Property RebatesReceived As String
		Get
			Return m_RebatesReceived
		End Get
		Set(value As String)
			m_RebatesReceived = value
			PageIsDirty = True
			RaisePropertyChanged("RebatesReceived")
		End Set
	End Property

	Public Property TotalFoodCost As String
		Get
			Return m_TotalFoodCost
		End Get
		Set(value As String)
			m_TotalFoodCost = value
			PageIsDirty = True
			RaisePropertyChanged("TotalFoodCost")
		End Set
	End Property

	Public Property FoodInstrumentNumber As Integer
		Get
			Return m_FoodInstrumentNumber
		End Get
		Set(value As Integer)
			m_FoodInstrumentNumber = value
			PageIsDirty = True
			RaisePropertyChanged("FoodInstrumentNumber")
		End Set
	End Property


	Public Property BankProcessingFees As String
		Get
			Return m_BankProcessingFees
		End Get
		Set(value As String)
			m_BankProcessingFees = value
			PageIsDirty = True
			RaisePropertyChanged("BankProcessingFees")
		End Set
	End Property

	Public Property TotalFoodInstrument As String
		Get
			Return m_TotalFoodInstrument
		End Get
		Set(value As String)
			m_TotalFoodInstrument = value
			PageIsDirty = True
			RaisePropertyChanged("TotalFoodInstrument")
		End Set
	End Property

	Public Property CheckStockCost As String
		Get
			Return m_CheckStockCost
		End Get
		Set(value As String)
			m_CheckStockCost = value
			PageIsDirty = True
			RaisePropertyChanged("CheckStockCost")
		End Set
	End Property

	Public Property CheckStockNumber As Integer
		Get
			Return m_CheckStockNumber
		End Get
		Set(value As Integer)
			m_CheckStockNumber = value
			PageIsDirty = True
			RaisePropertyChanged("CheckStockNumber")
		End Set
	End Property

	Public Property TotalCheckStock As String
		Get
			Return m_TotalCheckStock
		End Get
		Set(value As String)
			m_TotalCheckStock = value
			PageIsDirty = True
			RaisePropertyChanged("TotalCheckStock")
		End Set
	End Property

	''' <summary>
	''' Unlike the other totals it doesn't set PageIsDirty.
	''' </summary>
	Public Property GrandTotal As String
		Get
			Return m_GrandTotal
		End Get
		Set(value As String)
			m_GrandTotal = value
			RaisePropertyChanged("GrandTotal")
		End Set
	End Property

	''' <summary>
	''' Setting either value marks the page dirty.
	''' </summary>
	Public Property IsMonthToCloseSelected As Boolean
		Get
			Return m_IsMonthToCloseSelected
		End Get
		Set(value As Boolean)
			m_IsMonthToCloseSelected = value
			PageIsDirty = True
			RaisePropertyChanged("IsMonthToCloseSelected")
		End Set
	End Property

#End Region ' Public Properties

#Region " Generate Invoice "

	''' <summary>
	''' Saves in a fixed order because each record needs the ID of the one before: first the
	''' accounting transaction, then the invoice that points to it, then the adjustment and the
	''' invoice settings, each keyed by the invoice ID. Then it opens the report and resets the
	''' models for the next save.
	''' </summary>
	Private Sub OnGenerateEBCI(ByVal obj As Object)

		ClearAllValidationErrors()
		' Validation only checks that the computed parts add up to something other than zero; the
		' adjustment is not counted.
		Validate()
		If IsValid Then

			'Make calculations to get the final account amount 
			Dim redeemedFoodCalc As Decimal = If(m_RedeemedFoodCalculation.HasValue, CType(m_RedeemedFoodCalculation, Decimal), Decimal.Zero)
			Dim foodInstrumentCalc As Decimal = If(m_foodInstrumentCalculation.HasValue, CType(m_foodInstrumentCalculation, Decimal), Decimal.Zero)
			Dim CheckStockCalc As Decimal = If(m_CheckStockCalculation.HasValue, CType(m_CheckStockCalculation, Decimal), Decimal.Zero)

			'AP   1.Create a StateAccountingPreTransaction record
			Dim EBCIfiscalyear As FiscalYear = FiscalYear.GetFiscalYearByParticipationMonth(SelectedInvoiceMonth.ID, YearTypeEnum.TormevoWICPostCutover)
			Dim levelinfibciexp As LevelInfo = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(EBCIfiscalyear.ID, 1)

			' Stops before anything is saved, so no partial invoice is written when no level info
			' exists.
			If levelinfibciexp Is Nothing Then
				MessageBoxVM.Show(StringTable.Finance.EBCI.InformationMessages.NoChartofAccounts, "No Chart of Accounts", MessageBoxButton.OK, MessageBoxImage.Information)
				Exit Sub
			End If


			m_StateAccountingPreTransaction.AccountingPreTransactionCategoryID = Nothing
			m_StateAccountingPreTransaction.AccountingPreTransactionCategoryID = Model.StateAccountingPreTransaction.AccountingPreTransactionCategory.StateAgencyInvoice
			m_StateAccountingPreTransaction.Name = "EBCI Invoice"
			m_StateAccountingPreTransaction.LevelInfoID = levelinfibciexp.ID
			' The adjustment is not part of this amount; it is saved in its own record after the
			' invoice. With the worked figures, 800 + 15 + 80 = 895 is saved here while the screen
			' shows 885.
			m_StateAccountingPreTransaction.Amount = redeemedFoodCalc + foodInstrumentCalc + CheckStockCalc
			m_StateAccountingPreTransaction.StartDate = TormevoDate.Today.Date
			' Save returns the new ID, which the invoice record needs as its foreign key.
			m_StateAccountingPreTransaction.ID = m_StateAccountingPreTransaction.Save()

			' AP 2  Create a StateAgencyInvoice record
			'right now we are only saving the month and year of the date selected 
			'we are saving the day as the first of the month because there is no date field for the day

			m_StateAgencyInvoice.StateAccountingPreTransactionID = m_StateAccountingPreTransaction.ID
			' Uses the getter fallbacks, so the first agency and newest month are saved when
			' nothing was picked.
			m_StateAgencyInvoice.StateAgencyID = SelectedStateAgency.ID
			m_StateAgencyInvoice.LastRedemptionDate = SelectedInvoiceMonth.Description 'Full Date

			'New 
			m_StateAgencyInvoice.IsPaid = PaidInvoice
			m_StateAgencyInvoice.IsEBT = False

			' After this save the range start moves one month past the new redemption date, so a
			' recalculation starts after the month just invoiced.
			m_StateAgencyInvoice.ID = m_StateAgencyInvoice.SaveOrUpdateStateAgencyInvoice()

			'Calculate and set the next day after last invoice.
			m_DayAfterEndDateOfLastInvoice = m_StateAgencyInvoice.LastRedemptionDate.AddMonths(1)

			'Save any invoice adjustment
			If EBCIInvoiceAdjustment IsNot Nothing AndAlso EBCIInvoiceAdjustment.Amount <> 0 Then
				' Reached only when Amount is not Nothing and not zero: comparing a Nothing
				' nullable with 0 yields Nothing, which the If treats as False.
				EBCIInvoiceAdjustment.SaveAdjustment(m_StateAgencyInvoice.ID)
			End If

			'### for EBCI #####
			If (m_StateAgencyInvoiceSetting Is Nothing) Then
				' Created once and reused, so later saves from this screen overwrite the same
				' object's fields.
				m_StateAgencyInvoiceSetting = New StateAgencyInvoiceSetting
			End If
			' Keys the settings to the invoice just saved; the settings record stores the config
			' values used for this invoice.
			m_StateAgencyInvoiceSetting.StateAgencyInvoiceID = m_StateAgencyInvoice.ID
			m_StateAgencyInvoiceSetting.PerItemFeeChargedByNC = Decimal.Zero
			' Missing config values are saved as zero; the per-item fee field is always saved as
			' zero here.
			m_StateAgencyInvoiceSetting.BankProcessingFeePerItem = If(ConfigRequirementsEBCI.BankProcessingFee Is Nothing, Decimal.Zero, ConfigRequirementsEBCI.BankProcessingFee)
			m_StateAgencyInvoiceSetting.CheckStock = If(ConfigRequirementsEBCI.CheckStock Is Nothing, 0, ConfigRequirementsEBCI.CheckStock)
			m_StateAgencyInvoiceSetting.CostPerBoxOfCheckStock = If(ConfigRequirementsEBCI.CostPerBoxCheckStock Is Nothing, Decimal.Zero, ConfigRequirementsEBCI.CostPerBoxCheckStock)
			m_StateAgencyInvoiceSetting.Save()
			'### for EBCI *****
			PageIsDirty = False
			' Runs after all records are saved, so a report failure doesn't undo the saved
			' invoice.
			GenerateEBCIReport()

			'This is needed to AutoCalculate the Invoice Old month is removed from the Invoice pull down
			PreviousInvoiceMonth = m_StateAgencyInvoice.LastRedemptionDate.ToString("MMMM yyyy")

			' reset models for next save 
			m_StateAccountingPreTransaction = New StateAccountingPreTransaction
			' Assigned through fields, so no change notice is raised and the bound adjustment
			' display keeps its old text until the next refresh.
			m_StateAgencyInvoice = New StateAgencyInvoice
			m_EBCIInvoiceAdjustment = New EBCIInvoiceAdjustment
		Else
			IsValidationErrorSummaryVisible = True
		End If

	End Sub
	''' <summary>
	''' Finds the report by name regardless of case, fills parameters from the stored report values
	''' and a CalculateOutlaysAndParticipationData built for the selected month, then opens a
	''' viewer.
	''' </summary>
	Private Sub GenerateEBCIReport()
		Dim _ReportParam As ReportParameters

		Try
			' SingleOrDefault throws when two reports share the name; the Catch below turns that
			' into a status message.
			Dim report = (From _RL As Reports In ReportsMaintenance.Reports Where _RL.Name.ToLower = Reports.ReportName.GenerateInvoiceEBCI.StringValue.ToLower).SingleOrDefault

			' When the report is missing, only a status message is posted; the records saved
			' before this call stay saved.
			If report IsNot Nothing Then
				'This is a Report Engine Report
				Dim EBCIData = New CalculateOutlaysAndParticipationData(SelectedInvoiceMonth, SelectedStateAgency.ID, m_MonthlyFoodBreakdown)

				' All values are passed as strings through ToString, so they follow the current
				' culture's number and date format.
				_ReportParam = New ReportParameters
				_ReportParam.Add("pReportID", report.ID.ToString)
				' The state parameters come from the logged-in user, while the outlay and
				' participation data use the agency selected on the screen.
				_ReportParam.Add("pStateID", AppUser.GetStateAgencyID.ToString)
				_ReportParam.Add("State", AppUser.GetStateAgencyID.ToString)
				_ReportParam.Add("BillingMonth", SelectedInvoiceMonth.Description)
				_ReportParam.Add("StateAgencyName", AppUser.SelectedStateAgency.StateAgencyName)
				_ReportParam.Add("RedeemedFoodCost", m_RedeemedFoodCostRptParam.ToString)
				_ReportParam.Add("RebatesBilled", m_RebatesBilledRptParam.ToString)
				' Reads the adjustment object still held at this point, before OnGenerateEBCI
				' replaces it.
				_ReportParam.Add("TotalAdjustment", (If(EBCIInvoiceAdjustment.Amount.HasValue, EBCIInvoiceAdjustment.Amount.Value, Decimal.Zero)).ToString)
				_ReportParam.Add("SubTotalFICost", m_SubTotalFICostRptParam.ToString)
				_ReportParam.Add("SubTotalCheckStockCost", m_CheckStockCostRptParam.ToString)

				' Convert.ToInt32 on a Decimal rounds to the nearest whole number with ties going
				' to the even number: 1234.5 becomes 1234 and 1235.5 becomes 1236.
				_ReportParam.Add("ActualOutlaysNextMonth", Convert.ToInt32(EBCIData.FoodOutlaysForNextMonth).ToString)
				_ReportParam.Add("ActualOutlaysCurrentMonth", Convert.ToInt32(EBCIData.FoodOutlaysForCurrentMonth).ToString)
				_ReportParam.Add("ActualOutlaysFirstMonth", Convert.ToInt32(EBCIData.FoodOutlaysForFirstMonth).ToString)
				_ReportParam.Add("ActualOutlaysSecondMonth", Convert.ToInt32(EBCIData.FoodOutlaysForSecondMonth).ToString)
				_ReportParam.Add("ActualOutlaysThirdMonth", Convert.ToInt32(EBCIData.FoodOutlaysForThirdMonth).ToString)
				_ReportParam.Add("ActualOutlaysFourthMonth", Convert.ToInt32(EBCIData.FoodOutlaysForFourthMonth).ToString)

				_ReportParam.Add("PregnantPartCountForFirstMonth", EBCIData.PregnantWomenPartCountForFirstMonth.ToString)
				_ReportParam.Add("PregnantPartCountForSecondMonth", EBCIData.PregnantWomenPartCountForSecondMonth.ToString)
				_ReportParam.Add("PregnantPartCountForCurrentMonth", EBCIData.PregnantWomenPartCountForCurrentMonth.ToString)
				_ReportParam.Add("FullyBFPartCountForFirstMonth", EBCIData.FullyBFWomenPartCountForFirstMonth.ToString)
				_ReportParam.Add("FullyBFPartCountForSecondMonth", EBCIData.FullyBFWomenPartCountForSecondMonth.ToString)
				_ReportParam.Add("FullyBFPartCountForCurrentMonth", EBCIData.FullyBFWomenPartCountForCurrentMonth.ToString)
				_ReportParam.Add("PartiallyBFPartCountForFirstMonth", EBCIData.PartiallyBFWomenPartCountForFirstMonth.ToString)
				_ReportParam.Add("PartiallyBFPartCountForSecondMonth", EBCIData.PartiallyBFWomenPartCountForSecondMonth.ToString)
				_ReportParam.Add("PartiallyBFPartCountForCurrentMonth", EBCIData.PartiallyBFWomenPartCountForCurrentMonth.ToString)
				_ReportParam.Add("PostPartumPartCountForFirstMonth", EBCIData.PostPartumWomenPartCountForFirstMonth.ToString)
				_ReportParam.Add("PostPartumPartCountForSecondMonth", EBCIData.PostPartumWomenPartCountForSecondMonth.ToString)
				_ReportParam.Add("PostPartumPartCountForCurrentMonth", EBCIData.PostPartumWomenPartCountForCurrentMonth.ToString)
				_ReportParam.Add("InfantsFBFPartCountForFirstMonth", EBCIData.InfantsFullyBreastfedPartCountForFirstMonth.ToString)
				_ReportParam.Add("InfantsFBFPartCountForSecondMonth", EBCIData.InfantsFullyBreastfedPartCountForSecondMonth.ToString)
				_ReportParam.Add("InfantsFBFPartCountForCurrentMonth", EBCIData.InfantsFullyBreastfedPartCountForCurrentMonth.ToString)
				_ReportParam.Add("InfantsPBFPartCountForFirstMonth", EBCIData.InfantsPartiallyBreastfedPartCountForFirstMonth.ToString)
				_ReportParam.Add("InfantsPBFPartCountForSecondMonth", EBCIData.InfantsPartiallyBreastfedPartCountForSecondMonth.ToString)
				_ReportParam.Add("InfantsPBFPartCountForCurrentMonth", EBCIData.InfantsPartiallyBreastfedPartCountForCurrentMonth.ToString)
				_ReportParam.Add("InfantsFullyFormulaFedPartCountForFirstMonth", EBCIData.InfantsFullyFormulaFedPartCountForFirstMonth.ToString)
				_ReportParam.Add("InfantsFullyFormulaFedPartCountForSecondMonth", EBCIData.InfantsFullyFormulaFedPartCountForSecondMonth.ToString)
				_ReportParam.Add("InfantsFullyFormulaFedPartCountForCurrentMonth", EBCIData.InfantsFullyFormulaFedPartCountForCurrentMonth.ToString)
				_ReportParam.Add("ChildrenPartCountForFirstMonth", EBCIData.ChildrenPartCountForFirstMonth.ToString)
				_ReportParam.Add("ChildrenPartCountForSecondMonth", EBCIData.ChildrenPartCountForSecondMonth.ToString)
				_ReportParam.Add("ChildrenPartCountForCurrentMonth", EBCIData.ChildrenPartCountForCurrentMonth.ToString)
				_ReportParam.Add("CurrentMonthStartDate", EBCIData.CurrentMonth.StartDate.ToString)
				_ReportParam.Add("IsEBT", False.ToString)
				'create report viewer control 
				Dim ReportView = New ReportViewerControl(_ReportParam.ReportParameterList, String.Empty)
				' The viewer is opened right away and not stored in EBCIReport.
				ReportView.OpenIEWindow()

				RaisePropertyChanged("EBCIReport")

				PageIsDirty = False

				' The success message is posted only after the viewer opens, so a save followed by
				' a missing report posts "Report not found" instead.
				PostStatusMessage(StringTable.Finance.EBCI.InformationMessages.SaveSuccess, Events.StatusMessageTypeEnum.Informational)
			Else
				PostStatusMessage("Report not found")
			End If
		Catch ex As Exception
			' Any exception in building or opening the report, including lookups inside the nested
			' class, ends here as a status message.
			PostStatusMessage("Report Server Error: " & ex.Message)
		End Try
	End Sub

#Region " Calculate Outlays And Participant Data "

	''' <summary>
	''' Gathers, for one agency and a selected month, food outlays for six months (next month, the
	''' selected month and the four before it) and participation counts by category for three months
	''' (the selected month and the two before it). All values are computed once in the constructor
	''' and then only read.
	''' </summary>
	Public Class CalculateOutlaysAndParticipationData

		'private vars
		Private m_CurrentMonth As ParticipationMonth
		Private m_StateAgencyID As Integer

		''' <summary>
		''' Outlays are computed before counts; both read the month properties, which depend on
		''' m_CurrentMonth being set first.
		''' </summary>
		Public Sub New(ByVal participationMonth As ParticipationMonth, ByVal StateAgencyID As Integer,
					   ByVal MonthlyFoodBreakdown As List(Of FoodInstrumentCostByMonth))
			m_CurrentMonth = participationMonth
			m_StateAgencyID = StateAgencyID
			CalculateFoodActualOutlays(MonthlyFoodBreakdown)
			GetParticipationCounts()
		End Sub

		'Properties
		Public ReadOnly Property NextMonth As ParticipationMonth
			Get
				' Every read of a month property does a new lookup by month and year, so the
				' properties are not cached.
				Dim nexMonthIndate As Date = m_CurrentMonth.StartDate.AddMonths(1)
				Return ParticipationMonth.GetByMonth(nexMonthIndate.Month, nexMonthIndate.Year)
			End Get
		End Property

		Public ReadOnly Property CurrentMonth As ParticipationMonth
			Get
				Return m_CurrentMonth
			End Get
		End Property

		' First Month = month prior to current month
		Public ReadOnly Property FirstMonth As ParticipationMonth
			Get
				' AddMonths handles the year change, so a January current month gives December of
				' the year before.
				Dim firstMonthIndate As Date = m_CurrentMonth.StartDate.AddMonths(-1)
				Return ParticipationMonth.GetByMonth(firstMonthIndate.Month, firstMonthIndate.Year)

			End Get
		End Property

		Public ReadOnly Property SecondMonth As ParticipationMonth
			Get
				Dim secondMonthIndate As Date = m_CurrentMonth.StartDate.AddMonths(-2)
				Return ParticipationMonth.GetByMonth(secondMonthIndate.Month, secondMonthIndate.Year)
			End Get
		End Property
		Public ReadOnly Property ThirdMonth As ParticipationMonth
			Get
				Dim thirdMonthIndate As Date = m_CurrentMonth.StartDate.AddMonths(-3)
				Return ParticipationMonth.GetByMonth(thirdMonthIndate.Month, thirdMonthIndate.Year)
			End Get
		End Property
		Public ReadOnly Property FourthMonth As ParticipationMonth
			Get
				Dim fourthMonthIndate As Date = m_CurrentMonth.StartDate.AddMonths(-4)
				Return ParticipationMonth.GetByMonth(fourthMonthIndate.Month, fourthMonthIndate.Year)
			End Get
		End Property

		''' <summary>
		''' Applies the same rule to each category and month. It picks the food classification IDs
		''' for the category, sums the matching monthly total rows for that month, and uses the sum
		''' when rows exist and it is above zero; otherwise it asks the participation query.
		''' Example: rows of 120 and 30 give 150; rows summing to 0 use the query.
		''' </summary>
		Private Sub GetParticipationCounts()
			'Get the Food Classification for all the participation categories 
			' Women
			Dim FoodClassificationList As List(Of FoodClassification) = FoodClassification.GetAll

			'Get counts from the table where the numbers were created by us
			'First Create a collection of Monthly counts for Firstmonth, secondmonth and currentmonth
			'From that monthly count collection filter out based on the categories selected by us and just get the total count

			Dim monthlyTotalWicCatCollFirstMonth As IList(Of MonthlyTotalWICCategory) = MonthlyTotalWICCategory.GetInRange(m_StateAgencyID, FirstMonth.StartDate, FirstMonth.EndDate)
			' Three range queries are made once and reused across all categories, so each category
			' only filters rows held in memory.
			Dim monthlyTotalWicCatCollSecondMonth As IList(Of MonthlyTotalWICCategory) = MonthlyTotalWICCategory.GetInRange(m_StateAgencyID, SecondMonth.StartDate, SecondMonth.EndDate)
			Dim monthlyTotalWicCatCollCurrentMonth As IList(Of MonthlyTotalWICCategory) = MonthlyTotalWICCategory.GetInRange(m_StateAgencyID, CurrentMonth.StartDate, CurrentMonth.EndDate)

			' Both are lazy queries that run again on each Any and Sum call. The filter reads the
			' current foodclasssifications variable, so each month's counts must be taken before
			' the variable is reassigned for the next category.
			Dim foodclasssifications As IEnumerable(Of Integer)
			Dim monthlyTotalWicCat As IEnumerable(Of MonthlyTotalWICCategory)

			'Note this code is not unnecessarily complicated. This code addresses the Startdate and the enddate difference for the WIC categories in the monthly calculations.

			'Pregnant First Month 
			foodclasssifications = (From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Pregnant Select e.ID)
			' Only rows whose classification belongs to the current category's ID set are kept.
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			' A positive sum is required, so a month whose rows all hold zero falls back to the
			' participation query.
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PregnantWomenPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				PregnantWomenPartCountForFirstMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID,
																							   FirstMonth.ID, foodclasssifications.ToList)
			End If


			'Pregnant Second Month
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)

			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PregnantWomenPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)

			Else
				PregnantWomenPartCountForSecondMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID,
																					 SecondMonth.ID, foodclasssifications.ToList)

			End If

			'Pregnant Current Month
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)

			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PregnantWomenPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				PregnantWomenPartCountForCurrentMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID,
																   foodclasssifications.ToList)
			End If


			'Fully Breast Feeding Women First Month 
			foodclasssifications = (From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Breastfeeding And e.ctFormulaGivenAmountID = 2 Select e.ID)
			' The formula amount ID values here and below are used as shown; they split the
			' breastfeeding and infant categories.
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				FullyBFWomenPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				FullyBFWomenPartCountForFirstMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, FirstMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Fully Breast Feeding Women Second Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				FullyBFWomenPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				FullyBFWomenPartCountForSecondMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, SecondMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Fully Breast Feeding Women Current Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				FullyBFWomenPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				FullyBFWomenPartCountForCurrentMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Partially Breast Feeding Women first Month
			foodclasssifications =
(From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Breastfeeding And (e.ctFormulaGivenAmountID = 3 Or e.ctFormulaGivenAmountID = 4 Or e.ctFormulaGivenAmountID = 5) Select e.ID)
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			' Here rows alone decide, so existing rows that sum to zero are kept as zero and the
			' participation query is not called.
			If monthlyTotalWicCat.Any Then
				PartiallyBFWomenPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				PartiallyBFWomenPartCountForFirstMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, FirstMonth.ID,
																   foodclasssifications.ToList)
			End If


			'Partially Breast Feeding Women Second Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PartiallyBFWomenPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				PartiallyBFWomenPartCountForSecondMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, SecondMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Partially Breast Feeding Women Current Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PartiallyBFWomenPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				PartiallyBFWomenPartCountForCurrentMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID,
																   foodclasssifications.ToList)
			End If


			'PostPartum First Month 
			foodclasssifications = (From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Postpartum Select e.ID)
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PostPartumWomenPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				PostPartumWomenPartCountForFirstMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID,
																							   FirstMonth.ID, foodclasssifications.ToList)
			End If


			'PostPartum Second Month
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)

			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PostPartumWomenPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)

			Else
				PostPartumWomenPartCountForSecondMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID,
																					 SecondMonth.ID, foodclasssifications.ToList)

			End If

			'PostPartum Current Month
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)

			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				PostPartumWomenPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				PostPartumWomenPartCountForCurrentMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID, foodclasssifications.ToList)
			End If


			'Infants Fully Breastfeed Infants First Month 
			foodclasssifications = (From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Infant And e.ctFormulaGivenAmountID = 2 Select e.ID)
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsFullyBreastfedPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsFullyBreastfedPartCountForFirstMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, FirstMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Infants Fully Breastfeed Infants Second Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsFullyBreastfedPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsFullyBreastfedPartCountForSecondMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, SecondMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Infants Fully Breastfeed Infants Current Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsFullyBreastfedPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsFullyBreastfedPartCountForCurrentMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Infants PartiallyBreastfeed Infants First Month 
			foodclasssifications =
(From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Infant And (e.ctFormulaGivenAmountID = 3 Or e.ctFormulaGivenAmountID = 4) Select e.ID)
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsPartiallyBreastfedPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsPartiallyBreastfedPartCountForFirstMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, FirstMonth.ID,
																   foodclasssifications.ToList)
			End If


			'Infants PartiallyBreastfeed Infants Second Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsPartiallyBreastfedPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsPartiallyBreastfedPartCountForSecondMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, SecondMonth.ID, foodclasssifications.ToList)
			End If

			'Infants PartiallyBreastfeed Infants Current Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsPartiallyBreastfedPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsPartiallyBreastfedPartCountForCurrentMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID, foodclasssifications.ToList)
			End If

			'Infant Fully Formula Fed Infants First Month 
			foodclasssifications = (From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Infant And e.ctFormulaGivenAmountID = 5
				 Select e.ID)
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			' As with the partially breastfeeding first month, any matching rows are used even
			' when their sum is zero.
			If monthlyTotalWicCat.Any Then
				InfantsFullyFormulaFedPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsFullyFormulaFedPartCountForFirstMonth =
Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, FirstMonth.ID,
																   foodclasssifications.ToList)
			End If

			'Infant Fully Formula Fed Infants Second Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsFullyFormulaFedPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsFullyFormulaFedPartCountForSecondMonth =
   Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, SecondMonth.ID,
																	  foodclasssifications.ToList)
			End If

			'Infant Fully Formula Fed Infants Current Month 
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				InfantsFullyFormulaFedPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				'Get count from the participation table (given)
				InfantsFullyFormulaFedPartCountForCurrentMonth =
   Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID,
																	  foodclasssifications.ToList)
			End If


			'Children First Month 
			foodclasssifications = (From e In FoodClassificationList Where e.ctWicCategoryID = WicCategory.Child Select e.ID)
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollFirstMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)
			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				ChildrenPartCountForFirstMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				ChildrenPartCountForFirstMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID,
																							   FirstMonth.ID, foodclasssifications.ToList)
			End If


			'Children Second Month
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollSecondMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)

			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				ChildrenPartCountForSecondMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)

			Else
				ChildrenPartCountForSecondMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID,
																					 SecondMonth.ID, foodclasssifications.ToList)

			End If

			'Children Current Month
			monthlyTotalWicCat = From e In monthlyTotalWicCatCollCurrentMonth
								 Where foodclasssifications.Contains(e.FoodClassificationID)

			If monthlyTotalWicCat.Any AndAlso monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount) > 0 Then
				ChildrenPartCountForCurrentMonth = monthlyTotalWicCat.Sum(Function(e) e.ParticipationCount)
			Else
				ChildrenPartCountForCurrentMonth = Participation.GetParticipationCountByStateMonthFoodClassifications(m_StateAgencyID, m_CurrentMonth.ID, foodclasssifications.ToList)
			End If
		End Sub

		''' <summary>
		''' Each month's outlay is read from the breakdown fetched at the last reload, using the
		''' month's start date as the key.
		''' </summary>
		Private Sub CalculateFoodActualOutlays(ByVal MonthlyFoodCostBreakdown As List(Of FoodInstrumentCostByMonth))
			FoodOutlaysForNextMonth = EBCICalculationResult.GetTotalFoodCostForMonth(MonthlyFoodCostBreakdown, NextMonth.StartDate)
			FoodOutlaysForCurrentMonth = EBCICalculationResult.GetTotalFoodCostForMonth(MonthlyFoodCostBreakdown, CurrentMonth.StartDate)
			FoodOutlaysForFirstMonth = EBCICalculationResult.GetTotalFoodCostForMonth(MonthlyFoodCostBreakdown, FirstMonth.StartDate)
			FoodOutlaysForSecondMonth = EBCICalculationResult.GetTotalFoodCostForMonth(MonthlyFoodCostBreakdown, SecondMonth.StartDate)
			FoodOutlaysForThirdMonth = EBCICalculationResult.GetTotalFoodCostForMonth(MonthlyFoodCostBreakdown, ThirdMonth.StartDate)
			FoodOutlaysForFourthMonth = EBCICalculationResult.GetTotalFoodCostForMonth(MonthlyFoodCostBreakdown, FourthMonth.StartDate)
		End Sub

		' Outlays for the next month, current month and three months prior to first month.
		Public Property FoodOutlaysForFourthMonth As Decimal
		''' <summary>
		''' Filled once by CalculateFoodActualOutlays; the report rounds them to whole numbers.
		''' </summary>
		Public Property FoodOutlaysForThirdMonth As Decimal
		Public Property FoodOutlaysForSecondMonth As Decimal
		Public Property FoodOutlaysForFirstMonth As Decimal
		Public Property FoodOutlaysForCurrentMonth As Decimal
		Public Property FoodOutlaysForNextMonth As Decimal

		'Pregnant Women
		Public Property PregnantWomenPartCountForFirstMonth As Integer
		Public Property PregnantWomenPartCountForSecondMonth As Integer
		Public Property PregnantWomenPartCountForCurrentMonth As Integer

		'Fully Breast Feeding Women
		Public Property FullyBFWomenPartCountForFirstMonth As Integer
		Public Property FullyBFWomenPartCountForSecondMonth As Integer
		Public Property FullyBFWomenPartCountForCurrentMonth As Integer

		'Partially Breast Feeding Women
		Public Property PartiallyBFWomenPartCountForFirstMonth As Integer
		Public Property PartiallyBFWomenPartCountForSecondMonth As Integer
		Public Property PartiallyBFWomenPartCountForCurrentMonth As Integer

		'Postpartum Women
		Public Property PostPartumWomenPartCountForFirstMonth As Integer
		Public Property PostPartumWomenPartCountForSecondMonth As Integer
		Public Property PostPartumWomenPartCountForCurrentMonth As Integer

		' Full Breast Fedinfants 
		Public Property InfantsFullyBreastfedPartCountForFirstMonth As Integer
		Public Property InfantsFullyBreastfedPartCountForSecondMonth As Integer
		Public Property InfantsFullyBreastfedPartCountForCurrentMonth As Integer
		Public Property InfantsPartiallyBreastfedPartCountForFirstMonth As Integer
		Public Property InfantsPartiallyBreastfedPartCountForSecondMonth As Integer
		Public Property InfantsPartiallyBreastfedPartCountForCurrentMonth As Integer

		' Fully Formula Fed Infants 
		Public Property InfantsFullyFormulaFedPartCountForFirstMonth As Integer
		Public Property InfantsFullyFormulaFedPartCountForSecondMonth As Integer
		Public Property InfantsFullyFormulaFedPartCountForCurrentMonth As Integer

		'Children 
		Public Property ChildrenPartCountForFirstMonth As Integer
		Public Property ChildrenPartCountForSecondMonth As Integer
		Public Property ChildrenPartCountForCurrentMonth As Integer

	End Class
#End Region ' Calculate Outlays And Participant Data

	''' <summary>
	''' The message box and permission code are set before ShowPopup so the popup has them when it
	''' opens; saving there raises UpdateValues, which recalculates.
	''' </summary>
	Private Sub OnSettings(ByVal obj As Object)

		ConfigRequirementsEBCI.MessageBoxVM = MessageBoxVM
		ConfigRequirementsEBCI.AppPermissionCode = AppPermissionCode.ViewConfigRequirementsEBCI
		ConfigRequirementsEBCI.ShowPopup = True

	End Sub

	''' <summary>
	''' Publishes a navigate-back event with no payload and doesn't check PageIsDirty.
	''' </summary>
	Private Sub OnCancel(ByVal obj As Object)
		EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
	End Sub

#End Region ' Generate Invoice

#Region " Change config settings Details "

	''' <summary>
	''' Handles the settings save event; Reload False is enough because settings affect only the fee
	''' and check stock lines.
	''' </summary>
	Private Sub UpdateValuesCalculation()
		PostStatusMessage(StringTable.Finance.EBCI.InformationMessages.ConfigRequirementsSaved, Events.StatusMessageTypeEnum.Informational)
		InvoiceCalculations(False)
	End Sub

#End Region ' Change config settings Details

#Region " EBCI Invoice Adjustment "

	''' <summary>
	''' Removing before adding keeps repeated clicks from attaching the handler more than once,
	''' which would run the recalculation several times per close.
	''' </summary>
	Private Sub OnAddAdjustment(ByVal Obj As Object)

		EBCIInvoiceAdjustment.ShowPopup = True
		EBCIInvoiceAdjustment.MessageBoxVM = MessageBoxVM
		RemoveHandler EBCIInvoiceAdjustment.CancelAdjustment, AddressOf OnCancelAdjustment
		AddHandler EBCIInvoiceAdjustment.CancelAdjustment, AddressOf OnCancelAdjustment
	End Sub

	''' <summary>
	''' Runs whenever the adjustment popup raises CancelAdjustment; it refreshes the three derived
	''' bindings and the grand total without calling the service again.
	''' </summary>
	Private Sub OnCancelAdjustment()
		RaisePropertyChanged("InvoiceAdjustmentAmount")
		RaisePropertyChanged("InvoiceAdjustmentReason")
		RaisePropertyChanged("IsInvoiceAdjustmentVisible")
		' Reload False keeps the fetched food cost figures and only adds the new adjustment into
		' the grand total.
		InvoiceCalculations(False)
		PostStatusMessage(StringTable.Finance.EBCI.InformationMessages.AdjustmentSuccess, Events.StatusMessageTypeEnum.Informational)
		PageIsDirty = True
	End Sub

#End Region ' EBCI Invoice Adjustment

#Region " Commands "

	''' <summary>
	''' Each read builds a new command object.
	''' </summary>
	Public ReadOnly Property AddAdjustmentCommand As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnAddAdjustment)
		End Get
	End Property

	Public ReadOnly Property GenerateEBCICommand As System.Windows.Input.ICommand
		Get
			' Executable only while the page is not read-only.
			Return New RelayCommand(AddressOf OnGenerateEBCI, Function(a) Not PageIsReadOnly)
		End Get
	End Property

	Public ReadOnly Property SettingsCommand As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnSettings)
		End Get
	End Property

	Public ReadOnly Property OnCancelCommand As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property
#End Region ' Commands

#Region " Validate "

	''' <summary>
	''' Uses the same nullable-to-zero rule as OnGenerateEBCI; an adjustment alone doesn't make the
	''' invoice valid.
	''' </summary>
	Private Sub Validate()
		IsValidationErrorSummaryVisible = False

		'Make calculations to get the final account amount 
		Dim redeemedFoodCalc As Decimal = If(m_RedeemedFoodCalculation.HasValue, CType(m_RedeemedFoodCalculation, Decimal), Decimal.Zero)
		Dim foodInstrumentCalc As Decimal = If(m_foodInstrumentCalculation.HasValue, CType(m_foodInstrumentCalculation, Decimal), Decimal.Zero)
		Dim CheckStockCalc As Decimal = If(m_CheckStockCalculation.HasValue, CType(m_CheckStockCalculation, Decimal), Decimal.Zero)

		' Example: food cost 0, food instrument cost 0 and check stock cost 0 give 0 and an error
		' even with a 50 adjustment, while a food instrument cost of 15 alone passes.
		If (redeemedFoodCalc + foodInstrumentCalc + CheckStockCalc) = 0 Then
			AddValidationError("", StringTable.Finance.EBCI.ValidationMessages.NoDataGenerated, MessageType.Erratum)
			Exit Sub
		End If

	End Sub

#End Region ' Validate

End Class
