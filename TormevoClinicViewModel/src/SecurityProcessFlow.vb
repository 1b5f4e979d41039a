' Builds the view model for a process flow screen of eight calculation pictures and two
' connectors, each tied to a batch group from the group passed to the constructor. All of them
' share one MessageBoxVM. The pictures and the FTP transfer connector forward schedule requests to
' the inherited OnScheduleProcess. Visibility of restartable processes defers to the base class,
' and the Virginia group is further limited by the IsVirginia flag. RestartProcess restarts a
' group in the background and then calls a reloader, by default Reinitialize, which rebuilds every
' sub-view model and notifies bindings.
Imports Tormevo.Model

Public Class SecurityProcessFlow
    Inherits ProcessFlowVM
    Implements IProcessFlow

#Region " Constructors "

    Public Sub New(ByVal batchProcessGroup As BatchProcessGroup)
        MyBase.SystemProcessId = Model.Lookup.SystemProcesses.SecurityProcess
        m_BatchProcessGroup = batchProcessGroup
        Initialize()
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Every calculation picture in Initialize is built here, sharing the given message box and
    ''' forwarding its schedule events.
    ''' </summary>
    Private Function CreateCalcPictureVM(ByVal restartableProcId As Model.Lookup.BatchGroups, ByVal msgBox As MessageBoxVM) As ProcessCalcPicture
        Dim vm As New ProcessCalcPicture(restartableProcId, m_BatchProcessGroup.GetBatchProcessGroup(restartableProcId), Me) With {.MessageBoxVM = msgBox}
        AddHandler vm.OnScheduleTask, AddressOf OnScheduleProcess
        Return vm
    End Function

    Public Overrides Function IsRestartableProcessVisible(restartableProcId As Model.Lookup.BatchGroups) As Boolean
        ' The base check decides first, so the Virginia rule can only hide that group further; it
        ' can never show a group the base hides.
        Dim blnVisible As Boolean = MyBase.IsRestartableProcessVisible(restartableProcId)

        If blnVisible AndAlso restartableProcId = Model.Lookup.BatchGroups.Virginia_CustomerServiceIssue Then
            blnVisible = IsVirginia
        End If

        Return blnVisible
    End Function

    Private Sub Initialize()
        MessageBoxVM = New MessageBoxVM

        ' need this to determine if we should show certain state specific buttons
        IsVirginia = (From a In DataServicesFactory.GetCommonDataservice.GetStateAgencies()).Take(1).SingleOrDefault.StateID = 14

        DisqualifySanctionedIndividualsVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.DisqualifySanctionedIndividuals, MessageBoxVM)
        ExpiredUserAccountsBatchProcessVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.ExpiredUserAccounts, MessageBoxVM)
        FamilyWorkFlowBatchProcessVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.FamilyWorkFlow, MessageBoxVM)
        InventoryMaintenanceVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.InventoryMaintenance, MessageBoxVM)
        MchInventoryProductUpdateVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.MCH_InventoryProduct_Update, MessageBoxVM)
        RequalifySanctionedIndividualsVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.RequalifySanctionedIndividual, MessageBoxVM)
        StaffAndCertifictionReportsBatchProcessVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.StaffAndCertificateReports, MessageBoxVM)
        MasterCalendarCleanupVM = CreateCalcPictureVM(Model.Lookup.BatchGroups.MasterCalendarCleanup, MessageBoxVM)

        ' Connectors are built inline with explicit size and directions; this one points both ways
        ' and shows its edit settings button.
        PerformCapOrderFtpTransferVM = New ProcessConnector(Model.Lookup.BatchGroups.VC_PerformCapOrderFtpTransfer, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.VC_PerformCapOrderFtpTransfer), Me) With {.Height = 5, .Width = 400, .DirectionToBend = ProcessConnector.BendDirection.Down, .MessageBoxVM = MessageBoxVM, .DirectionToPoint = ProcessConnector.ConnectorDirection.Both, .EditSettingsButtonVisible = True}
        AddHandler PerformCapOrderFtpTransferVM.OnScheduleTask, AddressOf OnScheduleProcess

        ' No OnScheduleTask handler is attached to this connector, its bend amount is zero, and
        ' its edit settings button is hidden.
        VirginiaCustomerServiceIssueVM = New ProcessConnector(Model.Lookup.BatchGroups.Virginia_CustomerServiceIssue, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.Virginia_CustomerServiceIssue), Me) With {.BendAmount = 0, .Width = 400, .Height = 5, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = MessageBoxVM}
    End Sub

    ''' <summary>
    ''' Reuses the existing m_BatchProcessGroup rather than fetching it again; IsVirginia is
    ''' recomputed but is not among the change notices raised.
    ''' </summary>
    Private Sub Reinitialize()
        Initialize()
        RaisePropertyChanged("DisqualifySanctionedIndividualsVM", "ExpiredUserAccountsBatchProcessVM", "FamilyWorkFlowBatchProcessVM", "InventoryMaintenanceVM", "MchInventoryProductUpdateVM", "RequalifySanctionedIndividualsVM", "StaffAndCertifictionReportsBatchProcessVM", "MasterCalendarCleanupVM", "PerformCapOrderFtpTransferVM", "VirginiaCustomerServiceIssueVM")
    End Sub

    ''' <summary>
    ''' The command parameter must convert to Model.Lookup.BatchGroups. The detail view is opened for
    ''' that single group under this screen's SystemProcessId.
    ''' </summary>
    Private Sub OnCalcProcessNavigate(ByVal o As Object)
        ' The payload pairs the view name with a newly built single-process detail view model;
        ' CType throws if the parameter cannot convert.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = "BatchProcessDetail", .ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.SingleProcess, CType(o, Model.Lookup.BatchGroups), SystemProcessId)})
    End Sub

    Private Shared Sub OnBackNavigate(ByVal o As Object)
        ' Publishes a back-navigation event with no payload; it touches no instance state, which
        ' is why it can be Shared.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

#End Region

#Region " Public Methods "

    Public Sub RestartProcess(ByVal group As Model.Lookup.BatchGroups, ByVal reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess
        ' A Nothing reloader defaults to Reinitialize.
        If reloader Is Nothing Then
            reloader = AddressOf Reinitialize
        End If

        ' The restart runs asynchronously, with the reloader as the completion callback.
        StartAsynchronousTasksWithCallBack(New Action() {Sub()
                                                             BatchProcessGroup.RestartProcess(group)
                                                         End Sub}, AddressOf reloader.Invoke)
    End Sub

#End Region

#Region " Public Properties "

#Region " Properties "

    Public Property DisqualifySanctionedIndividualsVM As ProcessCalcPicture
    ''' <summary>
    ''' Set in Initialize from the first state agency and read by IsRestartableProcessVisible.
    ''' </summary>
    Public Property IsVirginia As Boolean
    Public Property ExpiredUserAccountsBatchProcessVM As ProcessCalcPicture
    Public Property FamilyWorkFlowBatchProcessVM As ProcessCalcPicture
    Public Property InventoryMaintenanceVM As ProcessCalcPicture
    Public Property MchInventoryProductUpdateVM As ProcessCalcPicture
    Public Property PerformCapOrderFtpTransferVM As ProcessConnector
    Public Property RequalifySanctionedIndividualsVM As ProcessCalcPicture
    Public Property StaffAndCertifictionReportsBatchProcessVM As ProcessCalcPicture
    Public Property VirginiaCustomerServiceIssueVM As ProcessConnector
    Public Property MasterCalendarCleanupVM As ProcessCalcPicture

#End Region

#Region " Commands "

    Public ReadOnly Property BackCommand() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand.
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property

    Public ReadOnly Property DrillDownToCalcDetailCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCalcProcessNavigate)
        End Get
    End Property

#End Region

#End Region

End Class
