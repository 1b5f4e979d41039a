' Shows the automated processing tasks and opens an edit popup for one task, through either the
' edit command or a double click on a result. Each edit creates a fresh
' AutomatedProcessingTaskDetail that shares this page's message box and permission code. Its save
' or cancel event reloads the task list from the model.
Imports System.Windows.Input
Imports Tormevo.Framework.Collections
Imports Tormevo.Model

Public Class AutomatedProcessingScheduleList
    Inherits ViewModelBase
    ''' <summary>
    ''' The message box is created here once and handed to every detail popup in OnEditTask.
    ''' </summary>
    Public Sub New()
        Dim messageBox As New MessageBoxVM
        Me.MessageBoxVM = messageBox
        HelpLink = Help.Manage_Process_Schedule
        Initialize()
    End Sub

    Private Sub Initialize()
        AutomatedProcessingTasks = New List(Of AutomatedProcessingTask)
        AutomatedProcessingTasks = AutomatedProcessingTask.GetAllAutomatedProcessingTasks()
        PageIsDirty = False

        ' AutomatedProcessingTasks is an auto-property with no change notification, so the refresh
        ' is announced here.
        RaisePropertyChanged("AutomatedProcessingTasks")
    End Sub

    Public Property AutomatedProcessingTasks As List(Of AutomatedProcessingTask)

    Private m_SelectedTask As AutomatedProcessingTask
    Public Property SelectedTask As AutomatedProcessingTask
        Get
            Return m_SelectedTask
        End Get
        Set(value As AutomatedProcessingTask)
            m_SelectedTask = value
            RaisePropertyChanged("SelectedTask")
        End Set
    End Property
    Private m_TaskScheduleList As AutomatedProcessingTaskDetail
    Public Property TaskScheduleList As AutomatedProcessingTaskDetail
        Get
            Return m_TaskScheduleList
        End Get
        Set(value As AutomatedProcessingTaskDetail)
            m_TaskScheduleList = value
            RaisePropertyChanged("TaskScheduleList")
        End Set
    End Property
    Public ReadOnly Property OnEditCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditTask, AddressOf OnEditTask_CanExecute)
        End Get
    End Property
    ''' <summary>
    ''' Both edit commands share this check, and OnEditTask passes the same code to the detail
    ''' popup.
    ''' </summary>
    Private Function OnEditTask_CanExecute(ByVal sender As Object) As Boolean
        Return SecurityManager.HasAccess(60067, True)
    End Function
    Public ReadOnly Property OnCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property SearchResultsDoubleClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditTask, AddressOf OnEditTask_CanExecute)
        End Get
    End Property
    Private Sub OnEditTask(ByVal e As Object)
        ' The command parameter must be an AutomatedProcessingTask; DirectCast throws for any
        ' other type.
        TaskScheduleList = New AutomatedProcessingTaskDetail(DirectCast(e, AutomatedProcessingTask))
        TaskScheduleList.AppPermissionCode = 60067
        TaskScheduleList.MessageBoxVM = Me.MessageBoxVM
        ' Handlers are attached to each new detail, so either ending of the popup reloads the
        ' list.
        AddHandler TaskScheduleList.SaveSuccess, AddressOf OnSaveSuccess
        AddHandler TaskScheduleList.CancelClicked, AddressOf OnCancelClicked
        TaskScheduleList.ShowPopUp = True
    End Sub
    Private Sub OnCancel(ByVal e As Object)
        EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    Private Sub OnSaveSuccess()
        Initialize()
    End Sub
    Private Sub OnCancelClicked()
        Initialize()
    End Sub
End Class
