' Builds and drives a view model for the voucher-generation batch flow. The constructor stores a
' batch process group, and Initialize derives seven ProcessConnector and three ProcessCalcPicture
' children from its sub-groups. All of the children share one MessageBoxVM and send their schedule
' requests to OnScheduleProcess. The commands publish navigation events through the shared event
' aggregator, either to a calculation detail view or back. RestartProcess runs a group restart as
' an asynchronous task and then calls a reloader, by default Reinitialize, which reloads the group
' from the factory, rebuilds every child and raises change notifications.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Services
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Model.Lookup
Imports Microsoft.Practices.Composite.Events

''' <summary>
''' Lays out one process flow diagram. m_BatchProcessGroup is set in the constructor and replaced by
''' Reinitialize, and it is the source every child view model reads its sub-group from.
''' </summary>
Public Class RedemptionProcessFlow
    Inherits ProcessFlowVM
    Implements IProcessFlow

#Region "Properties"

    ''' <summary>
    ''' The connector and calc-picture properties are replaced with new instances on each Initialize
    ''' call rather than updated in place, so bindings only see the new objects through the
    ''' notifications Reinitialize raises.
    ''' </summary>
    Public Property IssuanceProcessConnectorVM As ProcessConnector

    Public Property VendorProcessConnectorVM As ProcessConnector

    Public Property PriceProcessConnectorVM As ProcessConnector

    Public Property RedemptionProcessConnectorVM As ProcessConnector

    Public Property FarmersMarketRedemptionProcessConnectorVM As ProcessConnector

    Public Property FarmersMarketIssuanceProcessConnectorVM As ProcessConnector

    Public Property FarmersMarketVendorProcessConnectorVM As ProcessConnector

    ''' <summary>
    ''' The calc pictures take the same key, sub-group and parent arguments as the connectors but
    ''' get no layout settings here.
    ''' </summary>
    Public Property NTECalcPictureVM As ProcessCalcPicture

    Public Property FITypeCalcPictureVM As ProcessCalcPicture

    Public Property ExceptionCalcPictureVM As ProcessCalcPicture


#End Region

#Region "Commands"
    ''' <summary>
    ''' Each read creates a new RelayCommand and nothing is cached, so every binding that reads the
    ''' property gets its own object wrapping the same handler.
    ''' </summary>
    Public ReadOnly Property DrillDownToDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnFileProcessNavigate)
        End Get
    End Property

    ''' <summary>
    ''' The command parameter must convert to a BatchGroups value, because OnCalcProcessNavigate
    ''' casts it with CType and the cast throws otherwise.
    ''' </summary>
    Public ReadOnly Property DrillDownToCalcDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalcProcessNavigate)
        End Get
    End Property
    Public ReadOnly Property BackCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property


#End Region

#Region "Constructors"
    ''' <summary>
    ''' The group passed in must not be Nothing, since Initialize immediately calls
    ''' GetBatchProcessGroup on it.
    ''' </summary>
    Sub New(
           ByVal batchProcessGroup As Model.BatchProcessGroup)

        ' OnCalcProcessNavigate later forwards SystemProcessId to the detail view model, so it
        ' identifies this flow for navigation.
        SystemProcessId = SystemProcesses.VoucherGeneration

        m_BatchProcessGroup = batchProcessGroup

        Initialize()
    End Sub
#End Region

#Region "Methods"
    Private Sub Initialize()

        ' One MessageBoxVM is created first and handed to every child below, so the flow and all
        ' ten children use the same message box.
        Me.MessageBoxVM = New MessageBoxVM
        ' Each child gets its BatchGroups key, the matching sub-group from m_BatchProcessGroup,
        ' and Me as parent. Height differs per connector, from 120 for vendors down to 40 for the
        ' farmers market denormalization connector.
        Me.VendorProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.Vendors,
                                                           m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.Vendors),
                                                           Me) With {
            .Height = 120,
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.PriceProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.PriceandScript,
                                                          m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.PriceandScript),
                                                          Me) With {
            .Height = 100,
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.IssuanceProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.Issuance,
                                                             m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.Issuance),
                                                             Me) With {
            .Height = 80,
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.FarmersMarketIssuanceProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.Denomination,
                                                                          m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.Denomination),
                                                                          Me) With {
            .Height = 60,
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.FarmersMarketVendorProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.FarmersMarketDenormalization,
                                                                        m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.FarmersMarketDenormalization),
                                                                        Me) With {
            .Height = 40,
            .MessageBoxVM = Me.MessageBoxVM
        }

        ' Only the two redemption connectors set bend and point directions and hide the
        ' edit-settings button; the other connectors keep the ProcessConnector defaults for these.
        Me.RedemptionProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.Redemptions,
                                                               m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.Redemptions),
                                                               Me) With {
            .Height = 60,
            .DirectionToBend = ProcessConnector.BendDirection.Down,
            .DirectionToPoint = ProcessConnector.ConnectorDirection.Left,
            .EditSettingsButtonVisible = False,
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.FarmersMarketRedemptionProcessConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.FarmersMarketRedemptions,
                                                               m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.FarmersMarketRedemptions),
                                                               Me) With {
            .Height = 70,
            .DirectionToBend = ProcessConnector.BendDirection.Down,
            .DirectionToPoint = ProcessConnector.ConnectorDirection.Left,
            .EditSettingsButtonVisible = False,
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.NTECalcPictureVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.NTE,
                                                     m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.NTE),
                                                     Me) With {
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.FITypeCalcPictureVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.FIType,
                                                        m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.FIType),
                                                        Me) With {
            .MessageBoxVM = Me.MessageBoxVM
        }

        Me.ExceptionCalcPictureVM = New ProcessCalcPicture(Model.Lookup.BatchGroups.ExceptionCorrection,
                                                           m_BatchProcessGroup.GetBatchProcessGroup(BatchGroups.ExceptionCorrection),
                                                           Me) With {
            .MessageBoxVM = Me.MessageBoxVM
        }

        ' Every child raises OnScheduleTask into the same OnScheduleProcess handler. The handlers
        ' attach to the instances just created, so each run of Initialize subscribes its new
        ' children.
        AddHandler Me.VendorProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.PriceProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.IssuanceProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.RedemptionProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.FarmersMarketRedemptionProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.FarmersMarketIssuanceProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.FarmersMarketVendorProcessConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.NTECalcPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.FITypeCalcPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler Me.ExceptionCalcPictureVM.OnScheduleTask, AddressOf OnScheduleProcess

    End Sub

    Private Sub Reinitialize()

        ' Loads a fresh group for VoucherGeneration from the factory instead of reusing the
        ' constructor argument, so the rebuilt children reflect the state after a restart.
        m_BatchProcessGroup = (New Model.BatchProcessGroupFactory()).GetBatchFlowProcessGroup(SystemProcesses.VoucherGeneration)
        Initialize()
        ' Initialize replaced every child instance, so these notifications are what make bound
        ' views switch to the new objects. The names are plain strings, so renaming a property
        ' also means updating its string here.
        RaisePropertyChanged("PriceProcessConnectorVM",
                             "IssuanceProcessConnectorVM",
                             "VendorProcessConnectorVM",
                             "RedemptionProcessConnectorVM",
                             "RejectionOverrideProcessConnectorVM",
                             "NTECalcPictureVM",
                             "FITypeCalcPictureVM",
                             "ExceptionCalcPictureVM",
                             "FarmersMarketRedemptionProcessConnectorVM",
                             "FarmersMarketIssuanceProcessConnectorVM",
                             "FarmersMarketVendorProcessConnectorVM",
                             "PerformCAPOrderFTPTransferVM")
    End Sub


    ''' <summary>
    ''' Opens the BatchProcessDetail view with a Calculation detail view model, built from the group
    ''' passed as the command parameter and this flow's SystemProcessId. The view name and view
    ''' model travel together in one payload.
    ''' </summary>
    Private Sub OnCalcProcessNavigate(ByVal o As Object)

        Dim navigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim args = New NavMgrNavigationPayload() With {.View = "BatchProcessDetail",
                                                       .ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.Calculation,
                                                                                           CType(o, BatchGroups),
                                                                                           SystemProcessId)}
        navigateEvent.Publish(args)
    End Sub

    ''' <summary>
    ''' Declared Shared because it uses no instance state; it publishes the back event with no
    ''' payload.
    ''' </summary>
    Private Shared Sub OnBackNavigate(ByVal o As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Restarts one batch group in the background, then reloads the flow through the given reloader
    ''' or the default one.
    ''' </summary>
    Public Sub RestartProcess(ByVal group As Model.Lookup.BatchGroups, ByVal reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess
        ' The restart is wrapped as the only entry of an action array, the form
        ' StartAsynchronousTasksWithCallBack takes.
        Dim actions As Action() = New Action() {
            Sub()
                Model.BatchProcessGroup.RestartProcess(group)
            End Sub
        }
        ' Callers may pass Nothing to get the default reload, which rebuilds this flow through
        ' Reinitialize.
        If reloader Is Nothing Then
            reloader = AddressOf Reinitialize
        End If
        ' The reloader is wrapped in a plain Action so it can be passed as the callback alongside
        ' the restart action.
        StartAsynchronousTasksWithCallBack(actions, New Action(AddressOf reloader.Invoke))
    End Sub

#End Region


End Class
