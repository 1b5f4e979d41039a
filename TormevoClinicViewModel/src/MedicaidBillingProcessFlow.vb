' Builds the view model for a process flow screen with two batch-group connectors, one for claims
' and one for advice, both drawn from the batch process group passed in. Both connectors share one
' MessageBoxVM and send their schedule requests to the inherited OnScheduleProcess. RestartProcess
' runs the group restart as a background task and then calls a reloader. By default that reloader
' is Reinitialize, which fetches the group again, rebuilds the connectors and raises
' property-changed so bound views pick up the new instances.
Imports Tormevo.Model

Partial Public Class MedicaidBillingProcessFlow
    Inherits ProcessFlowVM
    Implements IProcessFlow

#Region " Constructors "

    Public Sub New(ByVal batchProcessGroup As BatchProcessGroup)
        MyBase.SystemProcessId = Model.Lookup.SystemProcesses.MedicaidBilling
        ' The group must be stored before Initialize, which reads it to build each connector.
        m_BatchProcessGroup = batchProcessGroup
        Initialize()
    End Sub

#End Region

#Region " Private Methods "

    Private Sub Initialize()
        MessageBoxVM = New MessageBoxVM
        ' Each connector gets the sub-group for its own batch group id from m_BatchProcessGroup,
        ' plus its own bend and pointing direction for drawing.
        MedicaidClaimsConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.Medicaid_820_835_Claims_Proc, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.Medicaid_820_835_Claims_Proc), Me) With {.MessageBoxVM = MessageBoxVM, .DirectionToBend = ProcessConnector.BendDirection.Up, .DirectionToPoint = ProcessConnector.ConnectorDirection.Right}
        MedicaidAdviceConnectorVM = New ProcessConnector(Model.Lookup.BatchGroups.Medicaid_Adv_820_835_Proc, m_BatchProcessGroup.GetBatchProcessGroup(Model.Lookup.BatchGroups.Medicaid_Adv_820_835_Proc), Me) With {.MessageBoxVM = MessageBoxVM, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left}

        AddHandler MedicaidClaimsConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler MedicaidAdviceConnectorVM.OnScheduleTask, AddressOf OnScheduleProcess
    End Sub

    Private Sub Reinitialize()
        ' A fresh group is fetched from the factory rather than reusing the old one, so the
        ' rebuilt connectors reflect the data after the restart.
        m_BatchProcessGroup = (New BatchProcessGroupFactory()).GetBatchFlowProcessGroup(Model.Lookup.SystemProcesses.MedicaidBilling)
        Initialize()
        RaisePropertyChanged("MedicaidClaimsConnectorVM", "MedicaidAdviceConnectorVM")
    End Sub


#End Region

#Region " Public Methods "

    Public Sub RestartProcess(ByVal group As Model.Lookup.BatchGroups, ByVal reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess
        ' A Nothing reloader falls back to Reinitialize, so the screen is rebuilt after every
        ' restart.
        If reloader Is Nothing Then
            reloader = AddressOf Reinitialize
        End If

        ' The restart runs asynchronously, and the reloader is invoked as the completion callback.
        StartAsynchronousTasksWithCallBack(New Action() {Sub()
                                                             BatchProcessGroup.RestartProcess(group)
                                                         End Sub}, AddressOf reloader.Invoke)
    End Sub


#End Region

#Region " Public Properties "

#Region " Properties "

    Public Property MedicaidAdviceConnectorVM As ProcessConnector
    Public Property MedicaidClaimsConnectorVM As ProcessConnector

#End Region
#Region " Commands "

    Public ReadOnly Property DrillDownToDetailCommand() As System.Windows.Input.ICommand
        Get
            ' Each read of the property returns a new RelayCommand.
            Return New RelayCommand(AddressOf OnFileProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property BackCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property

#End Region

#Region " Commands Execute "

    Private Sub OnBackNavigate(ByVal o As Object)
        ' Navigates by view name to the process dashboard.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("ProcessDashboard")
    End Sub

#End Region

#End Region

End Class
