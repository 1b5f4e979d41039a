' Provides shared behaviour for process-flow screens. It offers drill-down commands that navigate
' to the BatchProcessDetail view for a batch group, scheduling of the automated task tied to a
' batch group, and a per-group visibility check used by RestartableProcessToVisibilityConverter.
' Both drill-down commands build a BatchProcessDetail from the command parameter and the current
' SystemProcessId and publish it through the navigation event. They differ only in the BatchType
' they pass.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

''' <summary>
''' Base class for process flow view models
''' </summary>
''' <remarks></remarks>
Public Class ProcessFlowVM
    Inherits ViewModelBase

    Dim m_AutomatedProcessingTaskDetail As AutomatedProcessingTaskDetail
    Protected m_BatchProcessGroup As Tormevo.Model.BatchProcessGroup
    Protected Property SystemProcessId As Tormevo.Model.Lookup.SystemProcesses

#Region "Public Properties"

    Public Property AutomatedProcessingTaskDetail() As AutomatedProcessingTaskDetail
        Get
            Return m_AutomatedProcessingTaskDetail
        End Get
        Set(ByVal value As AutomatedProcessingTaskDetail)
            m_AutomatedProcessingTaskDetail = value
            ' Assigning a detail wires its SaveSuccess event to OnScheduleSaved, so a saved
            ' schedule posts a status message on this view model.
            AddHandler m_AutomatedProcessingTaskDetail.SaveSuccess, AddressOf OnScheduleSaved

            RaisePropertyChanged("AutomatedProcessingTaskDetail")
        End Set
    End Property

    Public ReadOnly Property DrillDownFileProcessCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFileProcessNavigate)
        End Get
    End Property

    Public ReadOnly Property DrillDownToTwoWayFileDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnTwoWayFileProcessNavigate)
        End Get
    End Property

    ''' <summary>
    ''' Overridable per batch group; the default defers to BatchGroup.GetIsVisible.
    ''' </summary>
    Public Overridable Function IsRestartableProcessVisible(ByVal restartableProcId As Tormevo.Model.Lookup.BatchGroups) As Boolean
        Return Tormevo.Model.Lookup.BatchGroup.GetIsVisible(restartableProcId)
    End Function
#End Region

#Region "Command handlers"
    Protected Sub OnFileProcessNavigate(o As Object)
        Dim navService = EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
        Dim args As New Events.NavMgrNavigationPayload
        args.View = "BatchProcessDetail"
        ' The command parameter must be a BatchGroups value; DirectCast throws
        ' InvalidCastException for anything else.
        args.ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.FileProcess, DirectCast(o, Tormevo.Model.Lookup.BatchGroups), SystemProcessId)
        navService.Publish(args)
    End Sub

    Protected Sub OnScheduleProcess(ByVal o As Tormevo.Model.Lookup.BatchGroups)
        Dim task As AutomatedProcessingTask = AutomatedProcessingTask.GetAutomatedTaskByBatchGroupID(o)

        If task IsNot Nothing Then
            ' Assigned through the property so the SaveSuccess handler is attached before the
            ' popup is shown. The detail shares this view model's MessageBoxVM.
            AutomatedProcessingTaskDetail = New AutomatedProcessingTaskDetail(task)
            AutomatedProcessingTaskDetail.AppPermissionCode = 60067
            AutomatedProcessingTaskDetail.MessageBoxVM = MessageBoxVM
            AutomatedProcessingTaskDetail.ShowPopUp = True
        Else
            ' When the group has no configured task, only an informational status message is
            ' posted.
            PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.TaskNotConfigured)
        End If
    End Sub

    Protected Sub OnScheduleSaved()
        PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.ScheduleSaveMessage)
    End Sub

    Protected Sub OnTwoWayFileProcessNavigate(o As Object)
        Dim navService = EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
        Dim args As New Events.NavMgrNavigationPayload
        args.View = "BatchProcessDetail"
        args.ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.TwoWayFileProcess, DirectCast(o, Tormevo.Model.Lookup.BatchGroups), SystemProcessId)
        navService.Publish(args)
    End Sub

#End Region

End Class
