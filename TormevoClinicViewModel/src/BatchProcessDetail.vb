' Drives the detail screen for one batch process group. The constructor loads the group with its
' logs and history, and InitializePicture builds at most one detail view model, chosen by batch
' type and batch group; the matching *Visible flag tells the view which panel to show. Commands
' are created on each property read and route to handlers that restart, schedule or configure the
' process, open a logged file, or navigate back to the flow screen of the owning system process. A
' restart runs in the background and then calls Reinitialize, which reloads the group, rebuilds
' the detail view model and raises change notifications so bindings reread logs and history. For
' the RebateFile group, a selected manufacturer is required before restarting, scheduling or
' editing settings, and that manufacturer's FTP configuration must exist before a restart or
' schedule.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Clinic.ViewModel.Events

Public Class BatchProcessDetail
	Inherits ViewModelBase

#Region " Properties "

	''' <summary>
	''' Group loaded with all logs for m_BatchGroup. Reinitialize replaces it wholesale after each
	''' restart, so every detail view model built around it must be rebuilt too.
	''' </summary>
	Private m_BatchProcessGroup As Tormevo.Model.BatchProcessGroup
	''' <summary>
	''' These three selectors are fixed at construction. They decide which detail view model is
	''' built, which buttons are visible, and which flow screen back navigation returns to.
	''' </summary>
	Private m_BatchType As BatchType
	Private m_BatchGroup As Tormevo.Model.Lookup.BatchGroups
	Private m_SystemProcess As Tormevo.Model.Lookup.SystemProcesses
	Private m_FileProcessConfigVM As BatchFileProcessConfig
	Private m_AutomatedProcessingTaskDetail As AutomatedProcessingTaskDetail

	''' <summary>
	''' Batch Type Enumeration
	''' </summary>
	Public Enum BatchType
		''' <summary>
		''' The batch type picks the outer branch of InitializePicture and which *Visible property
		''' returns True. Only one of FileProcessVisible, CalcProcessVisible, SingleProcessVisible
		''' and TwoWayFileProcessVisible can be True, since each compares m_BatchType to a different
		''' member.
		''' </summary>
		FileProcess = 0
		Calculation = 1
		SingleProcess = 2
		TwoWayFileProcess = 3
	End Enum


	''' <summary>
	''' Gets or sets the file process detail vm.
	''' </summary>
	''' <value>The file process detail vm.</value>
	Public Property FileProcessDetailVM As FileProcessDetail

	''' <summary>
	''' Built only for TwoWayFileProcess batches whose group is OverpaymentRecapture; it stays
	''' Nothing for every other combination.
	''' </summary>
	Public Property TwoWayFileProcessDetailVM As TwoWayFileProcessDetail

	''' <summary>
	''' Gets or sets the calc process detail VM.
	''' </summary>
	''' <value>The calc process detail VM.</value>
	Public Property CalcProcessDetailVM As CalcProcessDetail

	''' <summary>
	''' Gets or sets the single process detail VM.
	''' </summary>
	''' <value>The single process detail VM.</value>
	Public Property SingleProcessDetailVM As SingleProcessDetail

	''' <summary>
	''' Gets or sets a value indicating whether this instance is currently running.
	''' </summary>
	''' <value><c>true</c> if this instance is currently running; otherwise, <c>false</c>.</value>
	Public Property IsCurrentlyRunning() As Boolean
		Get
			' True when either the loaded group reports a run in progress or the local flag is
			' set. The local flag covers the gap between clicking restart and the group's own
			' state changing. When the group is Nothing, the result depends on the flag alone.
			Return (Not m_BatchProcessGroup Is Nothing AndAlso m_BatchProcessGroup.IsCurrentlyRunning) Or
				m_IsCurrentlyRunning
		End Get
		Private Set(ByVal value As Boolean)
			m_IsCurrentlyRunning = value
			' IsRestartEnabled is computed from this property and has no setter of its own, so it
			' is announced here whenever the running flag changes.
			RaisePropertyChanged("IsCurrentlyRunning", "IsRestartEnabled")
		End Set
	End Property
	''' <summary>
	''' Local running flag: set by OnRestartProcess, seeded from the group in InitializePicture, and
	''' cleared by Reinitialize and by back navigation.
	''' </summary>
	Private m_IsCurrentlyRunning As Boolean

	''' <summary>
	''' Gets a value indicating whether this instance is restart enabled.
	''' </summary>
	''' <value><c>true</c> if page is not readonly and this instance is not currently running; otherwise, <c>false</c>.</value>
	Public ReadOnly Property IsRestartEnabled As Boolean
		Get
			' Example: an editable page with nothing running gives True. Either a read-only page
			' or a run in progress gives False.
			Return Not PageIsReadOnly And Not IsCurrentlyRunning
		End Get
	End Property

	''' <summary>
	''' Gets a value indicating whether this instance is file process visible.
	''' </summary>
	''' <value><c>true</c> if this instance is file process visible; otherwise, <c>false</c>.</value>
	Public ReadOnly Property FileProcessVisible As Boolean
		Get
			Return m_BatchType = BatchType.FileProcess
		End Get
	End Property

	Public ReadOnly Property TwoWayFileProcessVisible As Boolean
		Get
			Return m_BatchType = BatchType.TwoWayFileProcess
		End Get
	End Property

	Public ReadOnly Property EditSettingsButtonVisible As Boolean
		Get
			' Shows for file and two-way file batches, except the WicImmediateUpload group. For
			' example, FileProcess with RebateFile gives True, FileProcess with WicImmediateUpload
			' gives False, and any Calculation batch gives False.
			Return (m_BatchType = BatchType.FileProcess Or m_BatchType = BatchType.TwoWayFileProcess) And m_BatchGroup <> Model.Lookup.BatchGroups.WicImmediateUpload
		End Get
	End Property

	''' <summary>
	''' Gets a value indicating whether this instance is calc process visible.
	''' </summary>
	''' <value><c>true</c> if this instance is calc process visible; otherwise, <c>false</c>.</value>
	Public ReadOnly Property CalcProcessVisible As Boolean
		Get
			Return m_BatchType = BatchType.Calculation
		End Get
	End Property

	''' <summary>
	''' Gets a value indicating whether this instance is single process visible.
	''' </summary>
	''' <value><c>true</c> if this instance is single process visible; otherwise, <c>false</c>.</value>
	Public ReadOnly Property SingleProcessVisible As Boolean
		Get
			Return m_BatchType = BatchType.SingleProcess
		End Get
	End Property

	''' <summary>
	''' Gets all batch process logs for the current batch group id.
	''' </summary>
	''' <value>All batch process logs.</value>
	Public ReadOnly Property AllBatchProcessLogs As BatchProcessLog()
		Get
			' Wraps each model log in a BatchProcessLog view model on every read. The array
			' therefore reflects the group as last loaded, and Reinitialize raises this name after
			' reloading.
			Return m_BatchProcessGroup.BatchProcessLogs.Select(Function(_Log) New BatchProcessLog(_Log)).ToArray()
		End Get
	End Property

	Public ReadOnly Property BatchProcessHistory As BatchProcessHistoryItem()
		Get
			' Each model history entry is converted into the nested BatchProcessHistoryItem class
			' below, which flattens nullable fields for display.
			Return m_BatchProcessGroup.BatchProcessHistoryItems.Select(Function(_Item) New BatchProcessHistoryItem(_Item)).ToArray()
		End Get
	End Property

	Public ReadOnly Property ViewRebateFileButtonVisible As Boolean
		Get
			' Only the RebateFile group shows the rebate controls, and this flag also decides
			' whether Manufacturers returns any suppliers.
			Return m_BatchGroup = Model.Lookup.BatchGroups.RebateFile
		End Get
	End Property

	Private m_Manufacturers As List(Of Tormevo.Model.FormulaSupplier)

	Public ReadOnly Property Manufacturers As List(Of Tormevo.Model.FormulaSupplier)
		Get
			' Each read queries all rebate formula suppliers again and stores them in
			' m_Manufacturers. Other groups get a new empty list, so a bound list shows nothing
			' rather than receiving Nothing.
			If ViewRebateFileButtonVisible Then
				m_Manufacturers = Tormevo.Model.FormulaSupplier.GetAllRebateFormulaSuppliers.ToList
				Return m_Manufacturers
			Else
				Return New List(Of Tormevo.Model.FormulaSupplier)
			End If
		End Get
	End Property

	Private m_SelectedManufacturer As Tormevo.Model.FormulaSupplier

	Public Property SelectedManufacturer As Tormevo.Model.FormulaSupplier
		Get
			Return m_SelectedManufacturer
		End Get
		Set(value As Tormevo.Model.FormulaSupplier)
			m_SelectedManufacturer = value
			' Copies the selection onto BatchProcessGroup as well, so that object already carries
			' the chosen supplier when OnRestartProcess calls RestartProcess on it.
			BatchProcessGroup.FormulaSupplier = m_SelectedManufacturer
			RaisePropertyChanged("SelectedManufacturer")
		End Set
	End Property

	''' <summary>
	''' Gets the latest batch process logs and the calc batch process logs for the current batch group id.
	''' </summary>
	''' <value>The latest batch process logs.</value>
	Public ReadOnly Property LatestBatchProcessLogs As BatchProcessLog()
		Get
			' Takes the logs from whichever detail view model matches the batch type. It returns
			' Nothing when that view model was not built, for instance for OperationalActivity
			' while SuppressEBTProcessingOfVendorOperationalBatchFile is on.
			If m_BatchType = BatchType.FileProcess AndAlso FileProcessDetailVM IsNot Nothing Then Return FileProcessDetailVM.BatchProcessLogs
			If m_BatchType = BatchType.Calculation AndAlso CalcProcessDetailVM IsNot Nothing Then Return CalcProcessDetailVM.BatchProcessLogs
			If m_BatchType = BatchType.SingleProcess AndAlso SingleProcessDetailVM IsNot Nothing Then Return SingleProcessDetailVM.BatchProcessLogs
			If m_BatchType = BatchType.TwoWayFileProcess AndAlso TwoWayFileProcessDetailVM IsNot Nothing Then Return TwoWayFileProcessDetailVM.BatchProcessLogs
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Gets or sets the file process config VM.
	''' </summary>
	''' <value>The file process config VM.</value>
	Public Property FileProcessConfigVM As BatchFileProcessConfig
		Get
			Return m_FileProcessConfigVM
		End Get
		Set(ByVal value As BatchFileProcessConfig)
			m_FileProcessConfigVM = value
			RaisePropertyChanged("FileProcessConfigVM")
		End Set
	End Property

	''' <summary>
	''' Gets the use case command to back navigate to process flow dashboard.
	''' </summary>
	''' <value>The back.</value>
	Public ReadOnly Property BackCommand As ICommand
		Get
			' Each read returns a new RelayCommand that carries only an execute action. Any guards
			' therefore live inside the handlers, as in OnRestartProcess.
			Return New RelayCommand(New Action(Of Object)(AddressOf OnBackNavigate))
		End Get
	End Property

	''' <summary>
	''' Gets the restart process command for process that are not currently running.
	''' </summary>
	''' <value>The start process.</value>
	Public ReadOnly Property RestartProcessCommand As ICommand
		Get
			Return New RelayCommand(New Action(Of Object)(AddressOf OnRestartProcess))
		End Get
	End Property

	''' <summary>
	''' Gets the schedule process command.
	''' </summary>
	''' <value>The schedule process command.</value>
	Public ReadOnly Property ScheduleProcessCommand As ICommand
		Get
			Return New RelayCommand(New Action(Of Object)(AddressOf OnScheduleProcess))
		End Get
	End Property

	''' <summary>
	''' Gets the config process command.
	''' </summary>
	''' <value>The config process command.</value>
	Public ReadOnly Property ConfigureProcessCommand As ICommand
		Get
			Return New RelayCommand(New Action(Of Object)(AddressOf OnConfigureProcess))
		End Get
	End Property

	''' <summary>
	''' Gets or sets the scheduled automated process detail VM.
	''' </summary>
	''' <value>The scheduled automated process detail.</value>
	Public Property AutomatedProcessingTaskDetail As AutomatedProcessingTaskDetail
		Get
			Return m_AutomatedProcessingTaskDetail
		End Get
		Set(ByVal value As AutomatedProcessingTaskDetail)
			m_AutomatedProcessingTaskDetail = value
			' Subscribes to SaveSuccess so that a saved schedule posts a status message through
			' OnScheduleSaved.
			AddHandler m_AutomatedProcessingTaskDetail.SaveSuccess, AddressOf OnScheduleSaved
			RaisePropertyChanged("AutomatedProcessingTaskDetail")
		End Set
	End Property

	''' <summary>
	''' Gets the command that will view a file.
	''' </summary>
	''' <value>The view detail file command.</value>
	Public ReadOnly Property ViewDetailFileCommand As ICommand
		Get
			Return New RelayCommand(New Action(Of Object)(AddressOf OnViewDetailFile))
		End Get
	End Property

#End Region

#Region " Constructors "

	''' <summary>
	''' Initializes a new instance of the <see cref="BatchProcessDetail" /> class.
	''' </summary>
	''' <param name="batchTypeID">The batch type identifier.</param>
	''' <param name="batchGroupID">The batch group identifier.</param>
	''' <param name="systemProcessID">The system process identifier.</param>
	Public Sub New(ByVal batchTypeID As BatchType, ByVal batchGroupID As Tormevo.Model.Lookup.BatchGroups, ByVal systemProcessID As Tormevo.Model.Lookup.SystemProcesses)
		m_BatchType = batchTypeID
		m_BatchGroup = batchGroupID
		m_SystemProcess = systemProcessID

		' The group must be loaded before InitializePicture runs, because every detail view model
		' is constructed around m_BatchProcessGroup and the running flag is read from it.
		m_BatchProcessGroup = (New BatchProcessGroupFactory).GetAllLogsProcessGroup(batchGroupID)

		' This MessageBoxVM is later handed to the schedule popup, so both use the same dialog
		' host.
		MessageBoxVM = New MessageBoxVM()
		InitializePicture()
	End Sub

#End Region

#Region " Methods "

	''' <summary>
	''' Builds the detail view model for the batch type. File batches pick a direction
	''' (CreateAndSendFile for outbound, ReceiveAndProcessFile for inbound) plus start and end
	''' location labels per group. Calculation batches always get a CalcProcessDetail, single
	''' batches always get a SingleProcessDetail, and two-way batches get one only for
	''' OverpaymentRecapture. Each title comes from Lookup.BatchGroup.GetName for the group.
	''' </summary>
	Private Sub InitializePicture()
		Select Case m_BatchType

			Case Is = BatchType.FileProcess

				Select Case m_BatchGroup

					Case Model.Lookup.BatchGroups.CreateMaroFile
						' Example: CreateMaroFile builds an outbound detail labelled from this
						' system to the external endpoint. The inbound cases below put the
						' external source in StartLocationText instead.
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "Tormevo"
						FileProcessDetailVM.EndLocationText = "MARO"

					Case Model.Lookup.BatchGroups.MaroMergeResponse
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "MARO"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					Case Model.Lookup.BatchGroups.LIResults
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "Environmental Health Lab"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					' These four file-creation groups share the same outbound direction and the
					' same endpoint labels.
					Case Model.Lookup.BatchGroups.CreateImmediateFile, Model.Lookup.BatchGroups.CreateScheduledFile, Model.Lookup.BatchGroups.CreateReissueFile, Model.Lookup.BatchGroups.CreateVoidFile
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "Tormevo"
						FileProcessDetailVM.EndLocationText = "WIC Bank"

					Case Model.Lookup.BatchGroups.WicImmediateUpload
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "WIC Bank"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					Case Model.Lookup.BatchGroups.CAPMasterCardStatement, Model.Lookup.BatchGroups.CAPMasterCardStatementReissue
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "Tormevo"
						FileProcessDetailVM.EndLocationText = "WIC Bank"

					Case Model.Lookup.BatchGroups.CAPMasterCardActivity
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "WIC Bank"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					Case Model.Lookup.BatchGroups.Pelnofen
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "Tormevo FTP Site"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					' Seven outbound request groups share one direction and one pair of endpoint
					' labels.
					Case Model.Lookup.BatchGroups.BankCardReplenishmentRequest, Model.Lookup.BatchGroups.CardReplenishmentRequest, Model.Lookup.BatchGroups.CardProductReplenishmentRequest, Model.Lookup.BatchGroups.CardProductReturnReplenishmentRequest, Model.Lookup.BatchGroups.TraditionalReturn, Model.Lookup.BatchGroups.Certification, Model.Lookup.BatchGroups.Redemption
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "MIS/Tormevo"
						FileProcessDetailVM.EndLocationText = "EBT/FTP Server"

					' Inbound counterpart of the previous case. It uses the same two endpoints
					' with the labels swapped, so the file flows from the FTP server into the
					' system.
					Case Model.Lookup.BatchGroups.BankCardReplenishmentConfirmation, Model.Lookup.BatchGroups.VendorStatement, Model.Lookup.BatchGroups.EmployeeFileConfirmation
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.EndLocationText = "MIS/Tormevo"
						FileProcessDetailVM.StartLocationText = "EBT/FTP Server"

					Case Model.Lookup.BatchGroups.OperationalActivity

						' When the system configuration suppresses processing of the vendor
						' operational batch file, no detail view model is created.
						' FileProcessVisible is still True, but LatestBatchProcessLogs returns
						' Nothing.
						If Not SystemConfiguration.Current.SuppressEBTProcessingOfVendorOperationalBatchFile Then
							FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
							FileProcessDetailVM.EndLocationText = "MIS/Tormevo"
							FileProcessDetailVM.StartLocationText = "EBT/FTP Server"
						End If

					Case Model.Lookup.BatchGroups.RebateInvoice
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "State FTP Server"
						FileProcessDetailVM.EndLocationText = "MIS/Tormevo"

					Case Model.Lookup.BatchGroups.RebateFile
						' Outbound rebate file. This group also enables the manufacturer picker
						' and the manufacturer checks in restart, schedule and configure.
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "MIS/Tormevo"
						FileProcessDetailVM.EndLocationText = "State FTP Server/Formula Supplier"

					Case Model.Lookup.BatchGroups.NAPProcess
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "PointInSight"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					Case Model.Lookup.BatchGroups.ProductInventory
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "MCHProductInventory"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					Case Model.Lookup.BatchGroups.WIRMAidtoCounties
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "WIRM(Aid to Counties)"
						FileProcessDetailVM.EndLocationText = "Tormevo"

					Case Model.Lookup.BatchGroups.VaCredentialing
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "Tormevo"
						FileProcessDetailVM.EndLocationText = "VA FTP Server"

					Case Model.Lookup.BatchGroups.VaCredentialingResponse
						FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.ReceiveAndProcessFile) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						FileProcessDetailVM.StartLocationText = "VA FTP Server"
						FileProcessDetailVM.EndLocationText = "Tormevo"

						'Calculation Process
					Case Model.Lookup.BatchGroups.CreateEBTRedeemAdjustment

					Case Model.Lookup.BatchGroups.DailyFinancial

					Case Model.Lookup.BatchGroups.PosttoArbor

					Case Model.Lookup.BatchGroups.DailyFinancialDetail

					Case Model.Lookup.BatchGroups.ArborSIMRecon

					Case Model.Lookup.BatchGroups.CashReconciliation

					Case Model.Lookup.BatchGroups.FINFinalizeBalance

					Case Model.Lookup.BatchGroups.FINSubmitCheck

					Case Model.Lookup.BatchGroups.FINApprove

					Case Model.Lookup.BatchGroups.DistributeCheck

					Case Model.Lookup.BatchGroups.FINPurge

					Case Model.Lookup.BatchGroups.VendorCreditMemo

					Case Model.Lookup.BatchGroups.AutomatedPayments

					Case Model.Lookup.BatchGroups.FCPayablesReconciliation

					Case Model.Lookup.BatchGroups.SubmitCheck

					Case Model.Lookup.BatchGroups.MaroStatements

					Case Model.Lookup.BatchGroups.MaroCheckDistributions

					Case Model.Lookup.BatchGroups.DailyFinancialDetailNoEBT

					Case Model.Lookup.BatchGroups.OverpaymentRecapture

					Case Model.Lookup.BatchGroups.PosttoArborNoEBT

					Case Model.Lookup.BatchGroups.ArborSIMReconNoEBT

					Case Model.Lookup.BatchGroups.CertificationIssuance

					Case Model.Lookup.BatchGroups.CentralFileScannerAuth

					Case Model.Lookup.BatchGroups.CentralFileScannerSummary

					Case Model.Lookup.BatchGroups.CentralFileScannerDetail

				End Select

			Case Is = BatchType.Calculation
				' Every calculation group gets the same view model; only the description text
				' differs by group.
				CalcProcessDetailVM = New CalcProcessDetail(m_BatchProcessGroup) With {.ProcessDescriptionText = Lookup.BatchGroup.GetName(m_BatchGroup)}

			Case Is = BatchType.SingleProcess

				Select Case m_BatchGroup

					Case Model.Lookup.BatchGroups.UploadMarketingFile
						' UploadMarketingFile is the only group that passes True as the second
						' constructor argument. Every other single-process group uses the
						' one-argument constructor.
						SingleProcessDetailVM = New SingleProcessDetail(m_BatchProcessGroup, True) With {.ProcessDescriptionText = Lookup.BatchGroup.GetName(m_BatchGroup)}

					Case Else
						SingleProcessDetailVM = New SingleProcessDetail(m_BatchProcessGroup) With {.ProcessDescriptionText = Lookup.BatchGroup.GetName(m_BatchGroup)}

				End Select
			Case Is = BatchType.TwoWayFileProcess
				Select Case m_BatchGroup

					Case Model.Lookup.BatchGroups.OverpaymentRecapture
						TwoWayFileProcessDetailVM = New TwoWayFileProcessDetail(m_BatchProcessGroup) With {.FileDisplayText = Lookup.BatchGroup.GetName(m_BatchGroup)}
						TwoWayFileProcessDetailVM.StartLocationText = "Tormevo"
						TwoWayFileProcessDetailVM.EndLocationText = "CAP Warehouse"
				End Select

		End Select

		' Seeds the local flag from the freshly loaded group. Going through the setter also raises
		' IsCurrentlyRunning and IsRestartEnabled.
		IsCurrentlyRunning = m_BatchProcessGroup.IsCurrentlyRunning
	End Sub

	''' <summary>
	''' Completion callback for a background restart. It reloads the group with its latest logs,
	''' rebuilds the detail view model around it, then clears the local flag. The getter still
	''' reports running if the reloaded group itself says so.
	''' </summary>
	Private Sub Reinitialize()

		m_BatchProcessGroup = (New BatchProcessGroupFactory).GetAllLogsProcessGroup(m_BatchGroup)

		InitializePicture()

		' When the process stops running then set Is Currently Running false to raise the restart enabled property change
		IsCurrentlyRunning = False

		' Raises every property that reads from the replaced group or detail view models, so bound
		' controls fetch the new data. The *Visible flags are not raised because batch type and
		' group never change after construction.
		RaisePropertyChanged("AllBatchProcessLogs", "BatchProcessHistory", "CalcProcessDetailVM", "LatestBatchProcessLogs", "FileProcessDetailVM", "SingleProcessDetailVM", "TwoWayFileProcessDetailVM")

	End Sub

	''' <summary>
	''' Clears the local running flag before leaving. It then publishes a navigation event carrying
	''' the flow view name for the owning system process, plus a new flow view model built from that
	''' process's flow group.
	''' </summary>
	Private Sub OnBackNavigate(ByVal o As Object)
		If IsCurrentlyRunning Then
			IsCurrentlyRunning = False
		End If

		' Example: a detail opened for the Finance system process navigates to the
		' FinanceProcessFlow view with a FinanceProcessFlow view model. A system process with no
		' case here falls to the dashboard branch.
		Select Case m_SystemProcess
			Case Model.Lookup.SystemProcesses.Redemption
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "RedemptionProcessFlow", .ViewModel = New RedemptionProcessFlow(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.Redemption))})

			Case Model.Lookup.SystemProcesses.VendorManagement
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "VendorProcessFlow", .ViewModel = New VendorProcessFlow(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.VendorManagement))})

			Case Model.Lookup.SystemProcesses.Finance
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "FinanceProcessFlow", .ViewModel = New FinanceProcessFlow(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.Finance))})

			Case Model.Lookup.SystemProcesses.Clinic
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "ClinicProcessFlow", .ViewModel = New ClinicProcessFlow(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.Clinic))})

			Case Model.Lookup.SystemProcesses.EBT
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "EBTBatchProcess", .ViewModel = New EBTBatchProcess(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.EBT))})

			Case Model.Lookup.SystemProcesses.Security
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "SecurityProcessFlow", .ViewModel = New SecurityProcessFlow(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.Security))})

			Case Model.Lookup.SystemProcesses.MedicaidBilling
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "MedicaidBillingProcessFlow", .ViewModel = New MedicaidBillingProcessFlow(New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.MedicaidBilling))})

			Case Else
				EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish(CType("ProcessDashboard", NavMgrNavigationPayload))

		End Select

	End Sub

	''' <summary>
	''' Guards run in order, and each one shows a message and returns: a run already in progress,
	''' Certification while disconnected, and for RebateFile a missing manufacturer or a
	''' manufacturer with no FTP configuration. A restart starts only after all of them pass.
	''' </summary>
	Private Sub OnRestartProcess(ByVal o As Object)

		' Checks the group's own state rather than the local flag, so it reflects the group as
		' last loaded.
		If m_BatchProcessGroup.IsCurrentlyRunning Then
			ShowMessageBox(StringTable.ProcessPictures.RestartProcess, "Unable To Start Process", MessageBoxButton.OK, MessageBoxImage.Warning, Nothing, False)
			Return
		End If

		If m_BatchGroup = Model.Lookup.BatchGroups.Certification And Not Tormevo.ProxyService.DisconnectedParameters.Online Then
			ShowMessageBox("You must be in a connected environment to access the online EBT system.", "Unable To Start Process", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
			Return
		End If

		If m_BatchGroup = Model.Lookup.BatchGroups.RebateFile Then

			If SelectedManufacturer Is Nothing Then
				ShowMessageBox("Please select a manufacturer.", "Unable To Start Process", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
				Return
			End If

			If FtpConfig.GetFtpConfigByFormulaSupplierID(SelectedManufacturer.ID) Is Nothing Then
				ShowMessageBox("Please edit manufacturer's settings before restarting.", "Unable To Start Process", MessageBoxButton.OK, MessageBoxImage.Warning, Nothing, False)
				Return
			End If
		End If

		' Setting the flag before starting disables restart through IsRestartEnabled while the
		' task runs. Reinitialize, passed as the completion callback, clears the flag again and
		' reloads the logs.
		IsCurrentlyRunning = True
		StartAsynchronousTasksWithCallBack({Sub() BatchProcessGroup.RestartProcess(m_BatchGroup)}, New Action(AddressOf New ReinitializeProcessFlowDelegate(AddressOf Reinitialize).Invoke))

	End Sub

	''' <summary>
	''' RebateFile schedules are kept per manufacturer. The task for the selected supplier is
	''' reused, or a new FormulaSupplierRebateFiles task for the RebateFile group is created when
	''' none exists. Other groups must already have a task for their batch group; otherwise a status
	''' message is posted and no popup opens.
	''' </summary>
	Private Sub OnScheduleProcess(ByVal o As Object)
		Dim Task As Tormevo.Model.AutomatedProcessingTask

		If m_BatchGroup = Model.Lookup.BatchGroups.RebateFile Then

			If SelectedManufacturer Is Nothing Then
				ShowMessageBox("Please select a manufacturer.", "Unable To Schedule Process", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
				Return
			End If

			If FtpConfig.GetFtpConfigByFormulaSupplierID(SelectedManufacturer.ID) Is Nothing Then
				ShowMessageBox("Please edit manufacturer's settings before scheduling.", "Unable To Schedule Process", MessageBoxButton.OK, MessageBoxImage.Warning, Nothing, False)
				Return
			End If

			Task = AutomatedProcessingTask.GetAutomatedProcessBySupplier(SelectedManufacturer.ID)

			If Task Is Nothing Then
				Task = New AutomatedProcessingTask With
				{.AutomatedProcessingTypeID = CInt(Lookup.AutomatedProcessingTypes.FormulaSupplierRebateFiles),
				 .ctBatchGroupID = Model.Lookup.BatchGroups.RebateFile}
			End If
		Else
			Task = AutomatedProcessingTask.GetAutomatedTaskByBatchGroupID(m_BatchGroup)

			If Task Is Nothing Then
				PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.TaskNotConfigured)
				Return
			End If
		End If

		' The task is wrapped in a new detail view model, whose setter hooks SaveSuccess. It is
		' then given the edit permission, the supplier ID when one is selected, and this screen's
		' MessageBoxVM before the popup is shown.
		AutomatedProcessingTaskDetail = New AutomatedProcessingTaskDetail(Task)
		AutomatedProcessingTaskDetail.AppPermissionCode = ApplicationPermission.PermissionEnum.EditScheduledProcesses

		If SelectedManufacturer IsNot Nothing Then
			AutomatedProcessingTaskDetail.FormulaSupplierID = SelectedManufacturer.ID
		End If

		AutomatedProcessingTaskDetail.MessageBoxVM = MessageBoxVM
		AutomatedProcessingTaskDetail.ShowPopUp = True

	End Sub

	''' <summary>
	''' Non-rebate groups edit the file configuration of their batch group. RebateFile edits the FTP
	''' configuration of the selected manufacturer, starting from a blank FormulaSupplierDelivery
	''' configuration when none exists yet.
	''' </summary>
	Private Sub OnConfigureProcess(ByVal o As Object)

		If m_BatchGroup <> Model.Lookup.BatchGroups.RebateFile Then
			FileProcessConfigVM = New BatchFileProcessConfig(m_BatchGroup) With {.AppPermissionCode = 40025}
		Else
			If SelectedManufacturer Is Nothing Then
				ShowMessageBox("Please select a manufacturer.", "Unable To Edit", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
				Return
			Else
				Dim FtpConfig = Tormevo.Model.FtpConfig.GetFtpConfigByFormulaSupplierID(SelectedManufacturer.ID)
				If FtpConfig Is Nothing Then
					FtpConfig = New Tormevo.Model.FtpConfig With {.FtpConfigTypeID = Model.Lookup.FtpConfigTypes.FormulaSupplierDelivery}
				End If

				FileProcessConfigVM = New BatchFileProcessConfig(FtpConfig) With {.AppPermissionCode = 40025}
			End If
		End If
		' The popup is kept hidden while OnSaveFtpConfig is attached to SaveComplete, then shown.
		FileProcessConfigVM.ShowPopup = False
		AddHandler FileProcessConfigVM.SaveComplete, AddressOf OnSaveFtpConfig
		FileProcessConfigVM.ShowPopup = True

	End Sub

	''' <summary>
	''' Only RebateFile saves need this extra step: the saved FTP configuration model is linked to
	''' the selected manufacturer's ID. Other groups do nothing further here.
	''' </summary>
	Private Sub OnSaveFtpConfig()
		If m_BatchGroup = Model.Lookup.BatchGroups.RebateFile Then
			FormulaSupplierToFtpConfig.InsertOrUpdateFormulaSupplierToFtpConfig(FileProcessConfigVM.FtpConfigModel, SelectedManufacturer.ID)
		End If
	End Sub

	Private Sub OnScheduleSaved()
		PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.ScheduleSaveMessage)
	End Sub

	''' <summary>
	''' Runs with the clicked history row as its parameter. It rejects a missing parameter, an
	''' object that is not a history item, or an empty file name. It then reads the file text
	''' through the reader for the row's batch process and opens it in a text display. Each failure
	''' posts a status message and stops.
	''' </summary>
	Private Sub OnViewDetailFile(param As Object)
		Dim HistoryItem As BatchProcessHistoryItem
		Dim ErrorDescription As String = Nothing
		Dim FileStream As String = Nothing

		If param Is Nothing Then
			PostStatusMessage("History object not found.")
			Return
		End If

		HistoryItem = TryCast(param, BatchProcessHistoryItem)

		If HistoryItem Is Nothing Then
			PostStatusMessage("Object provided is not a history object.")
			Return
		End If

		If String.IsNullOrEmpty(HistoryItem.FileName) Then
			PostStatusMessage("History object has empty file name.")
			Return
		End If

		' Determine what type of process this is.
		Select Case HistoryItem.BatchProcessID

			' Each reader reports success as a Boolean. On failure its message is taken from
			' ErrorDescription; on success the file text is read from FileStream.
			Case Lookup.BatchProcesses.ReadnApproveRebateInvoice
				If Not RebateInvoiceDetail.ReadRebateInvoiceDetailFile(HistoryItem.FileName, FileStream, ErrorDescription) Then
					PostStatusMessage(ErrorDescription)
					Return
				End If

			Case Lookup.BatchProcesses.ProcessTextUploadFileProcess
				If Not DataServicesFactory.GetCommonDataservice().ReadAllTextUpload(HistoryItem.FileName, FileStream, ErrorDescription) Then
					PostStatusMessage(ErrorDescription)
					Return
				End If

			Case Else
				' Only the two process IDs above can be viewed. For example, a row with
				' BatchProcessID 17 would post the unsupported message ending in 17.
				PostStatusMessage("Process ID is unsupported: " & HistoryItem.BatchProcessID)
				Return
		End Select

		' A read that succeeds but yields no text is still reported to the user and nothing is
		' displayed.
		If String.IsNullOrEmpty(FileStream) Then
			PostStatusMessage("Detail file is empty.")
			Return
		End If

		' Everything looks successful so far, show the user the file.
		ErrorDescription = Tormevo.Common.IO.NotepadDisplay.Display(FileStream, HistoryItem.FileName)

		' Display returns Nothing on success and an error description otherwise, which is posted
		' as a status message.
		If ErrorDescription IsNot Nothing Then
			PostStatusMessage(ErrorDescription)
			Return
		End If

	End Sub

#End Region

#Region " Private Classes "

	''' <summary>
	''' Flattened, display-ready copy of a model history entry. Nullable flags and counts become
	''' plain values, and the duration becomes formatted text.
	''' </summary>
	Public Class BatchProcessHistoryItem

#Region " Properties "

		Public Property BatchProcessID As Integer
		Public Property ProcessDate As Date
		Public Property IsSuccessful As Boolean
		Public Property ErrorDescription As String
		Public Property Duration As String
		Public Property CountOfRecordsInFile As Integer
		Public Property FileName As String

		Public ReadOnly Property ViewProcessFileButtonVisible As Boolean
			Get
				' Controls the per-row view-file button. Rows without a file name have nothing for
				' OnViewDetailFile to open, and it would reject them anyway.
				Return Not String.IsNullOrEmpty(FileName)
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New()
		End Sub

		Public Sub New(ByVal historyItem As Tormevo.Model.BatchProcessGroup.BatchProcessHistoryItem)
			BatchProcessID = historyItem.BatchProcessID
			ProcessDate = historyItem.ProcessStartTime
			' Nothing for IsSuccessful counts as failed: Nothing gives False, True gives True, and
			' False gives False.
			IsSuccessful = historyItem.IsSuccessful.HasValue AndAlso historyItem.IsSuccessful.Value
			' Example: "  Timeout  " becomes "Timeout". Nothing or an empty string becomes "", so
			' bindings never receive Nothing.
			If historyItem.ErrorDescription IsNot Nothing AndAlso historyItem.ErrorDescription.Length > 0 Then
				ErrorDescription = historyItem.ErrorDescription.Trim()
			Else
				ErrorDescription = ""
			End If
			FileName = historyItem.FileName
			' Uses the shared log formatter so that history rows and log rows display durations
			' the same way.
			Duration = Tormevo.Model.BatchProcessLog.FormatTimespan(historyItem.Duration)
			' A missing count leaves CountOfRecordsInFile at 0, which looks the same as a file
			' with no records.
			If historyItem.CountOfRecordsInFile.HasValue Then CountOfRecordsInFile = historyItem.CountOfRecordsInFile.Value
		End Sub

#End Region

	End Class

#End Region

End Class
