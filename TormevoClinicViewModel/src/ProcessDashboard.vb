' Backs a dashboard of background batch processes. The constructor loads one overview process
' group through a factory and wraps each system process (redemption, financial, reporting, clinic,
' vendor and security end-of-day, EBT, Medicaid billing) in a SystemProcessPicture. The pictures'
' OnScheduleTask events go to OnScheduleTaskSelected, which either opens a scheduling pop-up for
' that process's automated task or posts a status message when no task exists. The Medicaid
' billing picture is wired only when MedicaidBillingVisibility is true. The flow commands publish
' a navigation event through the event aggregator carrying a view name and a new flow view model,
' whose process group comes from the same factory at click time.
Imports Tormevo.Framework.Services
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class ProcessDashboard
    Inherits ViewModelBase


#Region "Member Variables"
    ''' <summary>
    ''' Overview group loaded once in the constructor; every picture is built from one of its
    ''' per-process flow groups, so it must be set before any picture is created.
    ''' </summary>
    Private m_ProcessGroup As Model.BatchProcessGroup
    ''' <summary>
    ''' Kept for the life of the dashboard; each navigate handler asks it for a flow group for its
    ''' own process instead of reusing m_ProcessGroup.
    ''' </summary>
    Private m_ProcessGroupFactory As Model.BatchProcessGroupFactory
#End Region 'Member Variables

#Region "Constructors"
    ''' <summary>
    ''' Public Constructor
    ''' </summary>
    Public Sub New()
        ' The factory has to exist before the overview group is requested on the next step, and
        ' the navigate handlers use it again later.
        m_ProcessGroupFactory = New Model.BatchProcessGroupFactory

        m_ProcessGroup = m_ProcessGroupFactory.GetBatchOverviewProcessGroup

        ' Each picture pairs the overview's flow group for one process with the SystemProcess
        ' lookup for the same enum value; if the two values differ, the picture shows one process
        ' but schedules another.
        RedemptionSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.Redemption), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.Redemption))
        FinancialSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.Financial), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.Financial))

        ReportingSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.Reporting), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.Reporting))
        ClinicEodSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.ClinicEOD), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.ClinicEOD))
        VendorEodSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.VendorEOD), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.VendorEOD))
        SecurityEodSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.SecurityEOD), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.SecurityEOD))
        EBTVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.EBT), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.EBT))
        MedicaidBillingSppVM = New SystemProcessPicture(m_ProcessGroup.GetFlowProcessGroup(Model.Lookup.SystemProcesses.MedicaidBilling), Model.Lookup.SystemProcess.GetByID(Model.Lookup.SystemProcesses.MedicaidBilling))
        ' Created here so OnScheduleTaskSelected can hand this one instance to every scheduling
        ' pop-up it opens.
        Me.MessageBoxVM = New MessageBoxVM()

        ' All pictures route to a single handler; the SystemProcess the picture passes tells the
        ' handler which automated task to look up.
        AddHandler RedemptionSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        AddHandler FinancialSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        AddHandler ReportingSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        AddHandler ClinicEodSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        AddHandler VendorEodSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        AddHandler SecurityEodSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        AddHandler EBTVM.OnScheduleTask, AddressOf OnScheduleTaskSelected
        ' True only when the configured state FIPS code equals 51. It is read once at construction
        ' and exposed read-only, so an existing dashboard does not pick up a later configuration
        ' change.
        Me._MedicaidBillingVisibility = CBool(SystemConfiguration.Current.StateFipsCode = 51)
        ' The Medicaid billing picture is always constructed above, but its schedule requests
        ' reach the handler only when the visibility flag is true.
        If _MedicaidBillingVisibility Then AddHandler MedicaidBillingSppVM.OnScheduleTask, AddressOf OnScheduleTaskSelected

        Me.HelpLink = Help.Manage_Background_Processes

    End Sub
#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' Runs when a picture raises OnScheduleTask. It looks up the automated task by the process ID.
    ''' When a task is found, it builds a detail view model, shares the dashboard's message box,
    ''' sets the permission code and raises the pop-up. When the lookup returns Nothing, it posts
    ''' the not-configured message and leaves any earlier detail in place.
    ''' </summary>
    Private Sub OnScheduleTaskSelected(o As Model.Lookup.SystemProcess)
        Dim mAutomatedProcessingTask As AutomatedProcessingTask
        mAutomatedProcessingTask = AutomatedProcessingTask.GetAutomatedTaskBySystemprocessID(o.ID)

        If mAutomatedProcessingTask IsNot Nothing Then
            ' Assigning through the property rather than the field subscribes OnScheduleSaved and
            ' raises PropertyChanged. Both happen before the message box, permission code and
            ' ShowPopUp are applied to the new detail.
            Me.AutomatedProcessingTaskDetail = New AutomatedProcessingTaskDetail(mAutomatedProcessingTask)
            Me.AutomatedProcessingTaskDetail.MessageBoxVM = Me.MessageBoxVM
            Me.AutomatedProcessingTaskDetail.AppPermissionCode = 60067
            Me.AutomatedProcessingTaskDetail.ShowPopUp = True
        Else
            PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.TaskNotConfigured)
        End If
    End Sub

    Private _RedemptionSppVM As SystemProcessPicture
    Public Property RedemptionSppVM As SystemProcessPicture
        Get
            Return _RedemptionSppVM
        End Get
        Set(value As SystemProcessPicture)
            _RedemptionSppVM = value
        End Set
    End Property

    Private _FinancialSppVM As SystemProcessPicture
    Public Property FinancialSppVM As SystemProcessPicture
        Get
            Return _FinancialSppVM
        End Get
        Set(value As SystemProcessPicture)
            _FinancialSppVM = value
        End Set
    End Property

    Private _ReportingSppVM As SystemProcessPicture
    Public Property ReportingSppVM As SystemProcessPicture
        Get
            Return _ReportingSppVM
        End Get
        Set(value As SystemProcessPicture)
            _ReportingSppVM = value
        End Set
    End Property

    Private _ClinicEodSppVM As SystemProcessPicture
    Public Property ClinicEodSppVM As SystemProcessPicture
        Get
            Return _ClinicEodSppVM
        End Get
        Set(value As SystemProcessPicture)
            _ClinicEodSppVM = value
        End Set
    End Property

    Private _VendorEodSppVM As SystemProcessPicture
    Public Property VendorEodSppVM As SystemProcessPicture
        Get
            Return _VendorEodSppVM
        End Get
        Set(value As SystemProcessPicture)
            _VendorEodSppVM = value
        End Set
    End Property

    Private _SecurityEodSppVM As SystemProcessPicture
    Public Property SecurityEodSppVM As SystemProcessPicture
        Get
            Return _SecurityEodSppVM
        End Get
        Set(value As SystemProcessPicture)
            _SecurityEodSppVM = value
        End Set
    End Property

    Private _EBTVM As SystemProcessPicture
    Public Property EBTVM As SystemProcessPicture
        Get
            Return _EBTVM
        End Get
        Set(value As SystemProcessPicture)
            _EBTVM = value
        End Set
    End Property

    Private _MedicaidBillingSppVM As SystemProcessPicture
    Public Property MedicaidBillingSppVM As SystemProcessPicture
        Get
            Return _MedicaidBillingSppVM
        End Get
        Set(value As SystemProcessPicture)
            _MedicaidBillingSppVM = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False; only the constructor changes it.
    ''' </summary>
    Private _MedicaidBillingVisibility As Boolean = False
    Public ReadOnly Property MedicaidBillingVisibility As Boolean
        Get
            Return _MedicaidBillingVisibility
        End Get
    End Property

    ''' <summary>
    ''' Load Redemption Flow Event
    ''' </summary>
    Public ReadOnly Property RedemptionFlowCommand As System.Windows.Input.ICommand
        Get
            ' Every read of the property builds a new RelayCommand. The second argument is the
            ' can-execute check, so the command is enabled only when PermissionCheck grants access
            ' to the named screen.
            Return New RelayCommand(AddressOf OnRedemptionNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Batch_eligibility_upload_process_screen)
        End Get
    End Property


    ''' <summary>
    ''' Load Financial Flow Event
    ''' </summary>
    Public ReadOnly Property FinancialFlowCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFinancialNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Receipts_and_disbursements_processing_screen)
        End Get
    End Property


    ''' <summary>
    ''' Load Reporting Flow Event
    ''' </summary>
    Public ReadOnly Property ReportingFlowCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnReportingNavigate)
        End Get
    End Property

    ''' <summary>
    ''' Load Clinic EOD Batch Flow Event
    ''' </summary>
    Public ReadOnly Property ClinicEodFlowCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClinicEODNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Clinic_closeout_process_screen)
        End Get
    End Property

    ''' <summary>
    ''' Load Vendor EOD Batch Flow Event
    ''' </summary>
    Public ReadOnly Property VendorEodFlowCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnVendorEODNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Vendor_closeout_process_screen)
        End Get
    End Property

    ''' <summary>
    ''' Load Security EOD Batch Flow Event
    ''' </summary>
    Public ReadOnly Property SecurityEodFlowCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSecurityEODNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Security_closeout_process_screen)
        End Get
    End Property

    ''' <summary>
    ''' Load EBT Batch Flow Event
    ''' </summary>
    Public ReadOnly Property EBTCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEBTNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Withdrawal_file_create_and_broadcast_screen)
        End Get
    End Property

    ''' <summary>
    ''' Load Medicaid Billing Batch Flow Event
    ''' </summary>
    Public ReadOnly Property MedicaidBillingFlowCommand As System.Windows.Input.ICommand
        Get
            ' Gated only by its own permission check; the command does not look at
            ' MedicaidBillingVisibility.
            Return New RelayCommand(AddressOf OnMedicaidBillingNavigate, AddressOf PermissionCheck.CheckAccessToAddress_Medicaid_billing_screen)
        End Get
    End Property

#End Region 'Properties


#Region "Methods"
    ''' <summary>
    ''' Redemption No Command Event
    ''' </summary>
    ''' <param name="o">object</param>
    Private Sub OnRedemptionNavigate(o As Object)

        ' Finally, tell the Navigation Manager to navigate to this location
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "RedemptionProcessFlow", .ViewModel = New RedemptionProcessFlow(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.Redemption))})

    End Sub

    ''' <summary>
    ''' Publishes a navigation request through the event aggregator. The payload names the view to
    ''' show and carries a new FinanceProcessFlow built on the flow group the factory returns at
    ''' click time, so each navigation gets its own view model instance.
    ''' </summary>
    Private Sub OnFinancialNavigate(o As Object)

        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "FinanceProcessFlow", .ViewModel = New FinanceProcessFlow(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.Financial))})

    End Sub

    Private Sub OnReportingNavigate(o As Object)

    End Sub

    ''' <summary>
    ''' Same pattern as the financial handler: the View string, the view model type and the
    ''' SystemProcesses value are paired by hand here and must all refer to the clinic end-of-day
    ''' flow.
    ''' </summary>
    Private Sub OnClinicEODNavigate(o As Object)
        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "ClinicProcessFlow", .ViewModel = New ClinicProcessFlow(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.ClinicEOD))})
    End Sub

    ''' <summary>
    ''' Vendor end-of-day version of the same publish; the process group is requested from the
    ''' factory, not taken from the overview group the picture shows.
    ''' </summary>
    Private Sub OnVendorEODNavigate(o As Object)
        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "VendorProcessFlow", .ViewModel = New VendorProcessFlow(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.VendorEOD))})
    End Sub

    ''' <summary>
    ''' Security end-of-day version of the same publish; a new SecurityProcessFlow is created on
    ''' each call.
    ''' </summary>
    Private Sub OnSecurityEODNavigate(o As Object)
        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "SecurityProcessFlow", .ViewModel = New SecurityProcessFlow(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.SecurityEOD))})
    End Sub

    ''' <summary>
    ''' EBT navigation publishes the view name "EBTBatchProcess" with a new EBTBatchProcess built on
    ''' the EBT flow group.
    ''' </summary>
    Private Sub OnEBTNavigate(Obj As Object)
        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "EBTBatchProcess", .ViewModel = New EBTBatchProcess(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.EBT))})
    End Sub

    ''' <summary>
    ''' Medicaid billing navigation follows the same pattern, with MedicaidBillingProcessFlow as
    ''' both view name and view model type.
    ''' </summary>
    Private Sub OnMedicaidBillingNavigate(o As Object)
        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "MedicaidBillingProcessFlow", .ViewModel = New MedicaidBillingProcessFlow(m_ProcessGroupFactory.GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.MedicaidBilling))})
    End Sub

    ''' <summary>
    ''' Cancel Event
    ''' </summary>
    ''' <param name="o">object</param>
    Private Sub OnCancel(o As Object)
        ' envent Aggregator
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub


    ''' <summary>
    ''' Gets the cancel command 
    ''' </summary>
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            ' No can-execute check is supplied, so this command is always enabled; OnCancel
            ' publishes NavigationManagerNavigateBackEvent with no payload.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Holds the most recently opened scheduling pop-up; a new one replaces it on each successful
    ''' task lookup.
    ''' </summary>
    Private m_AutomatedProcessingTaskDetail As AutomatedProcessingTaskDetail
    Public Property AutomatedProcessingTaskDetail As AutomatedProcessingTaskDetail
        Get
            Return m_AutomatedProcessingTaskDetail
        End Get
        Set(value As AutomatedProcessingTaskDetail)
            m_AutomatedProcessingTaskDetail = value
            ' Each newly assigned detail gets OnScheduleSaved attached to its SaveSuccess event,
            ' so a save made in the pop-up posts its confirmation on this dashboard.
            AddHandler m_AutomatedProcessingTaskDetail.SaveSuccess, AddressOf OnScheduleSaved
            ' Raised after the subscription, so a bound view sees the new detail only once it is
            ' already wired for save notifications.
            RaisePropertyChanged("AutomatedProcessingTaskDetail")
        End Set
    End Property

    ''' <summary>
    ''' Handler for SaveSuccess on whichever details were assigned through the property; it only
    ''' posts the schedule-saved status message.
    ''' </summary>
    Private Sub OnScheduleSaved()
        PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.ScheduleSaveMessage)

    End Sub
#End Region 'Methods
End Class
