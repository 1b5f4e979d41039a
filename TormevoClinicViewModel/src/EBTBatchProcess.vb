' Drives an on-screen diagram of the EBT batch flow. On construction it builds one child view
' model per batch group, gives each its own group data from the shared batch process group plus a
' single shared message box, and routes every child's OnScheduleTask event to OnScheduleProcess.
' The drill-down and back commands publish navigation events through the event aggregator instead
' of switching views themselves. RestartProcess restarts one group in the background and then, by
' default, calls Reinitialize. Reinitialize fetches a fresh group from the factory, rebuilds all
' children and raises change notifications so bound views pick up the new instances.
Imports Tormevo.Model.Lookup
Imports Tormevo.Model
Imports Tormevo.Common
Imports Tormevo.Clinic.ViewModel.Events


Public Class EBTBatchProcess
    Inherits ProcessFlowVM
    Implements IProcessFlow


    ''' <summary>
    ''' Vertical gap added between stacked connectors in the Top properties below.
    ''' </summary>
    Const OffsetTop As Double = 20

#Region " Constructors "

    ''' <summary>
    ''' m_BatchProcessGroup must be assigned before Initialize, because each child looks up its own
    ''' group from it.
    ''' </summary>
    Public Sub New(ByVal batchProcessGroup As BatchProcessGroup)
        SystemProcessId = SystemProcesses.EBTBatchProcess
        m_BatchProcessGroup = batchProcessGroup
        Initialize()
    End Sub

    ''' <summary>
    ''' Builds a calculation picture for one group and subscribes its scheduling event. Initialize
    ''' uses this only for the NTE calculation; the other pictures are built inline with the same
    ''' pattern.
    ''' </summary>
    Private Function CreateCalcPictureVM(ByVal restartableProcId As BatchGroups, ByVal msgBox As MessageBoxVM) As ProcessCalcPicture
        Dim proc = New ProcessCalcPicture(restartableProcId, m_BatchProcessGroup.GetBatchProcessGroup(restartableProcId), Me) With {.MessageBoxVM = msgBox}
        AddHandler proc.OnScheduleTask, AddressOf OnScheduleProcess
        Return proc
    End Function

    Private Sub Initialize()
        ' One MessageBoxVM is created per initialization and handed to every child, so all
        ' children report through the same message box. Reinitialize therefore replaces it too.
        MessageBoxVM = New MessageBoxVM
        NTECalculationVM = CreateCalcPictureVM(BatchGroups.NTECalculation, MessageBoxVM)
        ' Connectors differ only in their batch group and fixed Height. The outgoing-file
        ' connectors further down also set bend and arrow direction.
        WICVendorBatchFileVM = New ProcessConnector(BatchGroups.WICVendorBatchFileReceived, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.WICVendorBatchFileReceived), Me) With {.Height = 140, .MessageBoxVM = Me.MessageBoxVM}
        WICCorporationBatchFileVM = New ProcessConnector(BatchGroups.WICCorpBatchFileReceived, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.WICCorpBatchFileReceived), Me) With {.Height = 120, .MessageBoxVM = Me.MessageBoxVM}
        CategorySubcategoryBatchFileVM = New ProcessConnector(BatchGroups.CategorySubcatBatchFileReceived, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.CategorySubcatBatchFileReceived), Me) With {.Height = 100, .MessageBoxVM = Me.MessageBoxVM}
        UPCPLUNTEBatchFileVM = New ProcessConnector(BatchGroups.UPCPLUNTEBatchFileReceived, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.UPCPLUNTEBatchFileReceived), Me) With {.Height = 80, .MessageBoxVM = Me.MessageBoxVM}
        RequestACHPaymentFileVM = New ProcessConnector(BatchGroups.SendACHFile, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.SendACHFile), Me) With {.Height = 60, .MessageBoxVM = Me.MessageBoxVM}
        EBTEBAFailureVM = New ProcessCalcPicture(BatchGroups.ProcessEBTEBARejects_FAIL, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.ProcessEBTEBARejects_FAIL), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        ProcessExceptionsVM = New ProcessCalcPicture(BatchGroups.ProcessExceptions, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.ProcessExceptions), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        AutoBenefitProcessVM = New ProcessCalcPicture(BatchGroups.AutoBenefitProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.AutoBenefitProcess), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        FMNPVendorBatchFileVM = New ProcessConnector(BatchGroups.FMNPVendorBatchFileReceived, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.FMNPVendorBatchFileReceived), Me) With {.Height = 140, .MessageBoxVM = Me.MessageBoxVM}
        ' This connector and the other send-file connectors bend down, point left and hide the
        ' edit-settings button.
        CardChangeFileVM = New ProcessConnector(BatchGroups.SendCardChangeFile, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.SendCardChangeFile), Me) With {.Height = 60, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        ' When the configuration suppresses vendor operational file processing, this connector is
        ' not built. The property then keeps its earlier value, which is Nothing on a fresh
        ' instance, so views bound to it must tolerate Nothing.
        If (SystemConfiguration.Current.SuppressEBTProcessingOfVendorOperationalBatchFile = False) Then
            WICVendorOperationalActivationFileVM = New ProcessConnector(BatchGroups.WICVendorOperationalBatchFileReceived, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.WICVendorOperationalBatchFileReceived), Me) With {.Height = 70, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        End If
        DailyBenefitActivityFileVM = New ProcessConnector(BatchGroups.SendDailyBenefitActivityFile, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.SendDailyBenefitActivityFile), Me) With {.Height = 80, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        RedemptionFileEBTVM = New ProcessConnector(BatchGroups.SendRedemptionFileEBT, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.SendRedemptionFileEBT), Me) With {.Height = 90, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        EBTBenefitActivityReconciliationProcessVM = New ProcessCalcPicture(BatchGroups.EBTBenefitActivityReconciliationProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.EBTBenefitActivityReconciliationProcess), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        EBTRedemptionReconciliationVM = New ProcessCalcPicture(BatchGroups.EBTRedemptionReconciliationProcess, m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.EBTRedemptionReconciliationProcess), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        ' Each child raises OnScheduleTask on its own, and every one is routed to the single
        ' OnScheduleProcess handler.
        AddHandler WICVendorBatchFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler FMNPVendorBatchFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler WICCorporationBatchFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler CategorySubcategoryBatchFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler UPCPLUNTEBatchFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler RequestACHPaymentFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler EBTEBAFailureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ProcessExceptionsVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler CardChangeFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler AutoBenefitProcessVM.OnScheduleTask, AddressOf OnScheduleProcess
        ' Repeats the check above so a handler is attached only when the connector exists;
        ' AddHandler on a Nothing instance would throw.
        If (SystemConfiguration.Current.SuppressEBTProcessingOfVendorOperationalBatchFile = False) Then
            AddHandler WICVendorOperationalActivationFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        End If
        AddHandler DailyBenefitActivityFileVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler RedemptionFileEBTVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler EBTBenefitActivityReconciliationProcessVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler EBTRedemptionReconciliationVM.OnScheduleTask, AddressOf OnScheduleProcess
    End Sub

    ''' <summary>
    ''' Serves as the default reload after a restart. The group is re-read from the factory rather
    ''' than reused, so the rebuilt children reflect the restarted state.
    ''' </summary>
    Private Sub Reinitialize()
        m_BatchProcessGroup = (New BatchProcessGroupFactory()).GetBatchFlowProcessGroup(SystemProcesses.EBTBatchProcess)
        Initialize()
        ' The child properties are auto-implemented and raise no notification themselves, so this
        ' list must name each one. A property assigned in Initialize but left out here would keep
        ' showing its old instance in bound views.
        RaisePropertyChanged("NTECalculationVM", "WICVendorBatchFileVM", "FMNPVendorBatchFileVM", "WICCorporationBatchFileVM", "CategorySubcategoryBatchFileVM", "UPCPLUNTEBatchFileVM", "RequestACHPaymentFileVM", "EBTEBAFailureVM", "ProcessExceptionsVM", "CardChangeFileVM", "WICVendorOperationalActivationFileVM", "DailyBenefitActivityFileVM", "RedemptionFileEBTVM", "EBTBenefitActivityReconciliationProcessVM", "EBTRedemptionReconciliationVM", "AutoBenefitProcessVM")
    End Sub

#End Region

#Region " Properties "

    Public Property CardChangeFileVM As ProcessConnector

    Public Property NTECalculationVM As ProcessCalcPicture

    Public Property WICVendorBatchFileVM As ProcessConnector

    Public Property FMNPVendorBatchFileVM As ProcessConnector

    Public Property WICCorporationBatchFileVM As ProcessConnector

    Public Property CategorySubcategoryBatchFileVM As ProcessConnector

    Public Property UPCPLUNTEBatchFileVM As ProcessConnector

    Public Property RequestACHPaymentFileVM As ProcessConnector

    Public Property WICVendorOperationalActivationFileVM As ProcessConnector

    Public Property DailyBenefitActivityFileVM As ProcessConnector

    Public Property RedemptionFileEBTVM As ProcessConnector

    Public Property EBTEBAFailureVM As ProcessCalcPicture

    Public Property ProcessExceptionsVM As ProcessCalcPicture

    Public Property EBTBenefitActivityReconciliationProcessVM As ProcessCalcPicture

    Public Property EBTRedemptionReconciliationVM As ProcessCalcPicture


    ''' <summary>
    ''' The command parameter must be a BatchGroups value. CType on Nothing yields the enum's
    ''' default value, and any other type fails the cast. The detail view opens as a calculation
    ''' batch for this process.
    ''' </summary>
    Private Sub OnCalcProcessNavigate(o As Object)
        Dim navigationService As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As New NavMgrNavigationPayload With {.View = "BatchProcessDetail", .ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.Calculation, CType(o, BatchGroups), Me.SystemProcessId)}
        navigationService.Publish(payload)
    End Sub

    ''' <summary>
    ''' Same as the calculation drill-down, but the detail view opens as a single process.
    ''' </summary>
    Private Sub OnSingleProcessNavigate(o As Object)
        Dim navigationService As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As New NavMgrNavigationPayload()
        payload.View = "BatchProcessDetail"
        payload.ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.SingleProcess, CType(o, BatchGroups), Me.SystemProcessId)
        navigationService.Publish(payload)
    End Sub

    ''' <summary>
    ''' The parameter is ignored, and a Nothing payload is published to the back-navigation event.
    ''' </summary>
    Private Sub OnBackNavigate(ByVal o As Object)
        Dim backNavService As NavigationManagerNavigateBackEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)()
        backNavService.Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Each read returns a new RelayCommand, so a binding that re-reads the property gets a
    ''' distinct command instance. The same holds for the commands below.
    ''' </summary>
    Public ReadOnly Property DrillDownToDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFileProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property DrillDownToSingleProcessCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSingleProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property DrillDownToCalcDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCalcProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property BackCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property

    ''' <summary>
    ''' A Nothing reloader falls back to Reinitialize. The restart is passed as a one-element task
    ''' array, and the reloader is passed as its callback.
    ''' </summary>
    Public Sub RestartProcess(ByVal group As BatchGroups, reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess
        If reloader Is Nothing Then
            reloader = AddressOf Reinitialize
        End If
        Me.StartAsynchronousTasksWithCallBack(New Action() {Sub() BatchProcessGroup.RestartProcess(group)}, AddressOf reloader.Invoke)
    End Sub

    ''' <summary>
    ''' Fixed top of the vendor operational connector. The next two tops are chained from this
    ''' value.
    ''' </summary>
    Public ReadOnly Property WICVendorOperationalActivationFileTop As Double
        Get
            Return 260
        End Get
    End Property

    Public ReadOnly Property DailyBenefitActivityFileTop As Double
        Get
            ' With suppression off this is 260 + 20 = 280. With suppression on, the offset becomes
            ' 20 - 25 = -5, giving 255, so the daily file moves up into the space left by the
            ' connector that was not built.
            Return WICVendorOperationalActivationFileTop + If(SystemConfiguration.Current.SuppressEBTProcessingOfVendorOperationalBatchFile = True, OffsetTop - 25, OffsetTop)
        End Get
    End Property

    Public ReadOnly Property RedemptionFileEBTTop As Double
        Get
            ' Adds one more gap: 280 + 20 = 300 normally, or 255 + 20 = 275 when suppression is
            ' on.
            Return DailyBenefitActivityFileTop + OffsetTop
        End Get
    End Property

    ''' <summary>
    ''' Built and subscribed in Initialize like the other calculation pictures, and included in
    ''' Reinitialize's change notification.
    ''' </summary>
    Public Property AutoBenefitProcessVM As ProcessCalcPicture

#End Region

End Class
