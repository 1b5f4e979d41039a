' Builds and hosts the finance batch flow screen. The constructor stores the batch process group
' and the process id, then Initialize creates one connector or calc picture view model per finance
' batch group. All of them share one message box view model and send schedule requests to
' OnScheduleProcess. The commands publish navigation events through the event aggregator to drill
' into a detail view or go back. RestartProcess runs the model restart as an asynchronous task and
' hands a reload callback, by default Reinitialize, which rebuilds every child view model and
' announces the new instances.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.EventAggregator
Imports Tormevo.Framework
Imports System.Windows.Input
Imports Tormevo.Model.Lookup

Public Class FinanceProcessFlow
    Inherits ProcessFlowVM
    Implements IProcessFlow

#Region " Constructor "
    Public Sub New(ByVal batchProcessGroup As Tormevo.Model.BatchProcessGroup)
        ' Set before Initialize because Reinitialize later uses this id to fetch a fresh group
        ' from the factory.
        Me.SystemProcessId = SystemProcesses.FinanceProcess
        m_BatchProcessGroup = batchProcessGroup
        ' Must run after the group is stored, since every child reads its sub-group from
        ' m_BatchProcessGroup.
        Initialize()
    End Sub
#End Region

#Region " Initialize "

    Private Sub Initialize()
        ' Created first so each child built below receives the same instance; every call to
        ' Initialize replaces it.
        Me.MessageBoxVM = New MessageBoxVM
        ' Connectors are 550 by 50 with half bend. This one keeps the default bend direction,
        ' pointing and edit settings button, while the other three connectors bend down, point
        ' left and hide edit settings.
        Me.RebateInvoiceConnectorVM = New ProcessConnector(BatchGroups.RebateInvoiceProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.RebateInvoiceProcess), Me) With {.Width = 550, .Height = 50, .BendAmount = 0.5, .MessageBoxVM = Me.MessageBoxVM}
        Me.FinanceSystemTransactionVM = New ProcessConnector(BatchGroups.FinanceSystemTransactionProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.FinanceSystemTransactionProcess), Me) With {.Width = 550, .Height = 50, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .BendAmount = 0.5, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        Me.GadLocDataVM = New ProcessConnector(BatchGroups.GadLocDataProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.GadLocDataProcess), Me) With {.Width = 550, .Height = 50, .BendAmount = 0.5, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        ' Calc pictures take only the group id, its sub-group, this owner and the shared message
        ' box, with no layout settings.
        Me.ReprocessUnallocatedTransactionsPictureVM = New ProcessCalcPicture(BatchGroups.ReprocessUnallocatedTransactions, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.ReprocessUnallocatedTransactions), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.RebateCalculationVM = New ProcessCalcPicture(BatchGroups.RebateCalculationProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.RebateCalculationProcess), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.ObligationCalculationVM = New ProcessCalcPicture(BatchGroups.ObligationCalculationProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.ObligationCalculationProcess), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.AidtoCountiesVM = New ProcessConnector(BatchGroups.AidtoCountiesProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.AidtoCountiesProcess), Me) With {.Width = 550, .Height = 50, .BendAmount = 0.5, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}

        ' Add handlers to manage Editing the scheduler for each process
        AddHandler Me.RebateInvoiceConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        ' All seven children route schedule edit requests to the same handler.
        AddHandler Me.FinanceSystemTransactionVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.GadLocDataVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.ReprocessUnallocatedTransactionsPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.RebateCalculationVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.ObligationCalculationVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.AidtoCountiesVM.OnScheduleTask, AddressOf OnScheduleProcess
    End Sub

    Private Sub Reinitialize()

        ' Re-read by SystemProcessId, so the rebuild reflects the model after a restart rather
        ' than the object passed to the constructor.
        m_BatchProcessGroup = New Tormevo.Model.BatchProcessGroupFactory().GetBatchFlowProcessGroup(SystemProcessId)

        Initialize()
        ' The child properties are auto-implemented and raise nothing when Initialize assigns
        ' them, so the names are raised here; a name left out would keep its binding on the old
        ' instance.
        Me.RaisePropertyChanged("RebateInvoiceConnectorVM", _
                                "FinanceSystemTransactionVM", _
                                "GadLocDataVM", _
                                "ReprocessUnallocatedTransactionsPictureVM", _
                                "RebateCalculationVM", _
                                "ObligationCalculationVM", _
                                "AidtoCountiesVM")
    End Sub

#End Region

#Region " Navigation "

    Private Sub OnCalcProcessNavigate(ByVal o As Object)
        Dim eNav As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As New NavMgrNavigationPayload

        payload.View = "BatchProcessDetail"
        ' The command parameter must be a BatchGroups value, or DirectCast throws; the detail is
        ' opened as a Calculation batch for this flow's process id.
        payload.ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.Calculation, DirectCast(o, BatchGroups), Me.SystemProcessId)

        ' Publishing asks the navigation manager to show the BatchProcessDetail view bound to this
        ' view model.
        eNav.Publish(payload)
    End Sub

    Private Sub OnBackNavigate(ByVal o As Object)
        ' Going back needs no payload, so Nothing is published.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#Region " Commands "

    Public ReadOnly Property DrillDownToDetailCommand() As ICommand
        Get
            ' Each read builds a new RelayCommand, so the command keeps no state between bindings.
            Return New RelayCommand(AddressOf Me.OnFileProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property DrillDownToCalcDetailCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCalcProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property BackCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnBackNavigate)
        End Get
    End Property

#End Region

#Region " Connectors & Agencies "

    Public Property AidtoCountiesVM() As ProcessConnector

    Public Property RebateInvoiceConnectorVM() As ProcessConnector

    Public Property FinanceSystemTransactionVM() As ProcessConnector

    Public Property GadLocDataVM() As ProcessConnector

    Public Property ReprocessUnallocatedTransactionsPictureVM() As ProcessCalcPicture

    Public Property RebateCalculationVM() As ProcessCalcPicture

    Public Property ObligationCalculationVM() As ProcessCalcPicture

#End Region

    ''' <summary>
    ''' Lets a caller restart one batch group and choose how the screen reloads afterwards.
    ''' </summary>
    Public Sub RestartProcess(group As BatchGroups, reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess
        ' With no reloader supplied, the default rebuilds this flow through Reinitialize.
        If reloader Is Nothing Then reloader = New ReinitializeProcessFlowDelegate(AddressOf Reinitialize)
        ' The restart runs as an asynchronous task, and the reloader's Invoke is handed over as
        ' the callback instead of being called here.
        StartAsynchronousTasksWithCallBack(New System.Action() {Sub() Tormevo.Model.BatchProcessGroup.RestartProcess(group)}, AddressOf reloader.Invoke)
    End Sub

End Class
