' Drives the vendor batch-process flow screen. The constructor stores the batch process group and
' builds one ProcessCalcPicture view model for each of five batch groups. All five share one
' MessageBoxVM and send their OnScheduleTask events to OnScheduleProcess. A flag taken from the
' first state agency record is exposed as IsVirginia for the view's pipe connectors. The commands
' publish navigation events to the shell's Navigation Manager through the event aggregator.
' RestartProcess runs a group restart asynchronously and then rebuilds the pictures, by default
' through Reinitialize, which fetches the group again and repeats Initialize.
Imports System.Windows.Input
Imports Tormevo.Model

Public Class VendorProcessFlow
    Inherits ProcessFlowVM
    Implements IProcessFlow
    ''' <summary>
    ''' Backing field for IsVirginia. Initialize writes it directly, skipping the setter, so
    ''' Initialize must raise the change notification itself.
    ''' </summary>
    Private m_IsVirginia As Boolean

#Region " Ctor"

    ''' <summary>
    ''' The group must be stored before Initialize runs, because each picture is built from a
    ''' sub-group looked up in m_BatchProcessGroup.
    ''' </summary>
    Public Sub New(ByVal batchProcessGroup As BatchProcessGroup)
        SystemProcessId = Model.Lookup.SystemProcesses.VendorProcessFlow
        m_BatchProcessGroup = batchProcessGroup

        ' Determine state to control pipe connecters in the view
        Initialize()
    End Sub

    Private Sub Initialize()
        MessageBoxVM = New MessageBoxVM
        ' Only the first record returned is considered, and the flag is true only when its StateID
        ' equals 14.
        Dim stateAgency = (From r In DataServicesFactory.GetCommonDataservice().GetStateAgencies() Take 1).SingleOrDefault()
        If stateAgency.StateID = 14 Then
            m_IsVirginia = True
        Else
            m_IsVirginia = False
        End If

        ' Needed because the field was set without the IsVirginia setter. When Initialize runs
        ' again from Reinitialize, this also makes the view read the flag again.
        RaisePropertyChanged("IsVirginia")

        ' Each picture gets the same MessageBoxVM instance created above, so all five report
        ' through one message box.
        HighRiskUpdatePictureVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.HighRiskUpdate, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.HighRiskUpdate), Me) With {.MessageBoxVM = MessageBoxVM}
        ReminderAlertGenerationPictureVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.ReminderAlertGeneration, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.ReminderAlertGeneration), Me) With {.MessageBoxVM = MessageBoxVM}
        MonitoringVisitRoutineNotificationVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.MonitoringVisitRoutineNotification, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.MonitoringVisitRoutineNotification), Me) With {.MessageBoxVM = MessageBoxVM}
        VendorStatusUpdateVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.VendorStatusUpdate, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.VendorStatusUpdate), Me) With {.MessageBoxVM = MessageBoxVM}
        VendorSystemAlertVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.VendorSystemAlert, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.VendorSystemAlert), Me) With {.MessageBoxVM = MessageBoxVM}

        ' Each Initialize run creates new pictures and subscribes only those, so after
        ' Reinitialize the handlers sit on the replacement objects.
        AddHandler HighRiskUpdatePictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ReminderAlertGenerationPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler MonitoringVisitRoutineNotificationVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler VendorStatusUpdateVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler VendorSystemAlertVM.OnScheduleTask, AddressOf OnScheduleProcess
    End Sub

#End Region

#Region " Commands"
    Public ReadOnly Property BackCommand() As ICommand
        Get
            ' A new RelayCommand is built on every read of this property.
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property

    Public ReadOnly Property DrillDownCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDrillDown)
        End Get
    End Property

    ''' <summary>
    ''' The command parameter must be a Model.Lookup.BatchGroups value, or the CType below throws.
    ''' </summary>
    Private Shared Sub OnDrillDown(ByVal o As Object)
        'Publish the File Process Event on the appropiate event handler. The Shell's Navigation
        'Manager is the subscriber.
        Dim ev = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()

        'Define and initialize the navigation payload state object.
        Dim state As New Events.NavMgrNavigationPayload With {
                                                              .View = "BatchProcessDetail",
                                                              .ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.SingleProcess, CType(o, Model.Lookup.BatchGroups), Model.Lookup.SystemProcesses.VendorProcessFlow)
                                                              }

        'Publish the event and state to the Navigation Manager.
        ev.Publish(state)
    End Sub

    ''' <summary>
    ''' Works like OnDrillDown, except that the detail view opens in FileProcess mode instead of
    ''' SingleProcess.
    ''' </summary>
    Private Sub OnFileProcessNavigate(ByVal o As Object)
        'Publish the File Process Event on the appropiate event handler. The Shell's Navigation
        'Manager is the subscriber.
        Dim ev = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()

        'Define and initialize the navigation payload state object.
        Dim state As New Events.NavMgrNavigationPayload With {
                                                              .View = "BatchProcessDetail",
                                                              .ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.FileProcess, CType(o, Model.Lookup.BatchGroups), Model.Lookup.SystemProcesses.VendorProcessFlow)
                                                              }

        'Publish the event and state to the Navigation Manager.
        ev.Publish(state)
    End Sub
#End Region

#Region " Properties"
    Public Property HighRiskUpdatePictureVM() As ProcessCalcPicture

    Public Property ReminderAlertGenerationPictureVM() As ProcessCalcPicture

    Public Property MonitoringVisitRoutineNotificationVM() As ProcessCalcPicture

    Public Property VendorStatusUpdateVM() As ProcessCalcPicture

    Public Property VendorSystemAlertVM() As ProcessCalcPicture

    Public Property IsVirginia() As Boolean
        Get
            Return m_IsVirginia
        End Get
        Set(value As Boolean)
            m_IsVirginia = value
            RaisePropertyChanged("IsVirginia")
        End Set
    End Property
#End Region

#Region " Functions"
    Private Sub Reinitialize()
        ' A new group is fetched from the factory so the rebuilt pictures reflect the current
        ' state of the process flow.
        m_BatchProcessGroup = New BatchProcessGroupFactory().GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.VendorProcessFlow)
        Initialize()

        ' The picture properties are auto-implemented and raise no notification of their own, so
        ' the replaced pictures must be announced here for the view to rebind.
        RaisePropertyChanged("HighRiskUpdatePictureVM", "ReminderAlertGenerationPictureVM", "MonitoringVisitRoutineNotificationVM", "VendorStatusUpdateVM", "VendorSystemAlertVM", "MCHProductInventoryUpdateVM")
    End Sub

#End Region

#Region " Methods"
    Private Shared Sub OnBackNavigate(ByVal o As Object)
        Dim ev = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)()

        'Publish the event and state to the Navigation Manager.
        ev.Publish(Nothing)
    End Sub

    Public Sub RestartProcess(ByVal group As Model.Lookup.BatchGroups, ByVal reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess
        ' When the caller passes no reloader, the default one rebuilds this flow through
        ' Reinitialize.
        If reloader Is Nothing Then
            reloader = New ReinitializeProcessFlowDelegate(AddressOf Reinitialize)
        End If

        ' The restart of the chosen group is the only task. The reloader is wrapped in an Action
        ' and handed over as the callback, because ReinitializeProcessFlowDelegate is a different
        ' delegate type.
        StartAsynchronousTasksWithCallBack(New Action() {Sub() BatchProcessGroup.RestartProcess(group)}, New Action(AddressOf reloader.Invoke))
    End Sub
#End Region

End Class
