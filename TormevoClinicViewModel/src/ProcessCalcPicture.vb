' View model for one process-group picture in a process-flow screen. It reads the model process
' group for its schedule, success and time values and turns them into a status code. It also
' offers commands. Restart is handed to the parent `IProcessFlow` unless the group is running.
' Schedule raises `OnScheduleTask` with the command parameter. Back publishes a navigation event.
' The schedule button starts visible only for the Billing batch group.
Imports System.Windows
Imports System.Windows.Input

Public Class ProcessCalcPicture
    Inherits ViewModelBase


#Region " Private Members "

    Private m_ProcessGroup As Model.BatchProcessGroup
    Private m_BatchGroup As Model.Lookup.BatchGroups
    Private m_Parent As IProcessFlow


#End Region 'Private Members

#Region " Public "

    Public Event OnScheduleTask(ByVal BatchGroup As Model.Lookup.BatchGroups)

#End Region ' Public 

#Region " Commands "

    Public ReadOnly Property BackCommand() As ICommand
        Get
            ' The getter builds a new `RelayCommand` on every read, which works because the
            ' handler is shared and uses no instance state.
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property

#End Region 'Commands

#Region " Properties "

    Property Name As String

    Public ReadOnly Property ExecutedOnSchedule As Boolean
        Get
            Return m_ProcessGroup.ExecutedOnSchedule
        End Get
    End Property

    Public ReadOnly Property IsSuccessful() As Boolean?
        Get
            Return m_ProcessGroup.IsSuccessful
        End Get
    End Property

    Public ReadOnly Property ProcessStatus() As Integer?
        Get
            ' Maps to 0 (not run on schedule, or result unknown), 1 (success) or 2 (failure). For
            ' example, ExecutedOnSchedule True and IsSuccessful False gives 2, and IsSuccessful
            ' Nothing gives 0 whatever the schedule flag.
            If (Me.ExecutedOnSchedule And Me.IsSuccessful.HasValue) Then
                If Me.IsSuccessful.Value = False Then
                    Return 2
                Else
                    Return 1
                End If
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property StartTime() As Date?
        Get
            Return m_ProcessGroup.ProcessStartDateTime
        End Get
    End Property

    Public ReadOnly Property EndTime() As Date?
        Get
            Return m_ProcessGroup.ProcessEndDateTime
        End Get
    End Property

    Public ReadOnly Property BatchGroup As Model.Lookup.BatchGroups
        Get
            Return m_BatchGroup
        End Get
    End Property

#Region " CalcPic "

    Public ReadOnly Property RestartProcessCommand As ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnRestartProcess)
        End Get
    End Property

#Region "ScheduleButton"
    Public ReadOnly Property ScheduleProcessCommand As ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnScheduleProcess)
        End Get
    End Property

    ''' <summary>
    ''' Backing value for `IsScheduleCommandVisible`. The constructor writes it directly, so no
    ''' change notification is raised during construction.
    ''' </summary>
    Private Property m_IsScheduleCommandVisible As Boolean = False
    ''' <summary>
    ''' Pass Through from Security for Read/Write Scheduling
    ''' </summary>
    Public Property IsScheduleCommandVisible As Boolean
        Get
            Return Me.m_IsScheduleCommandVisible
        End Get
        Set(value As Boolean)
            Me.m_IsScheduleCommandVisible = value
            Me.RaisePropertyChanged("IsScheduleCommandVisible")
        End Set
    End Property

#End Region ' Schedule Button


    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' Reads ignore any value stored through the setter and always ask `SecurityManager`
            ' for the `ProcessFlow` role.
            Return SecurityManager.IsReadOnly(Model.Security.Role.ProcessFlow, False)
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
        End Set
    End Property

#End Region ' CalcPic

#End Region ' Properties

#Region " Constructor "

    Public Sub New(ByVal batchGroup As Model.Lookup.BatchGroups, ByVal processGroup As Model.BatchProcessGroup, ByVal parent As IProcessFlow)
        m_BatchGroup = batchGroup
        m_ProcessGroup = processGroup
        ' `processGroup` is dereferenced here, so it must not be Nothing. `Name` is copied once
        ' and does not follow later renames of the group.
        Me.Name = processGroup.Name
        m_Parent = parent

        ' Only Billing starts with the schedule button shown; other groups stay hidden until
        ' `IsScheduleCommandVisible` is set.
        If m_BatchGroup = Model.Lookup.BatchGroups.Billing Then
            m_IsScheduleCommandVisible = True
        End If
    End Sub

#End Region ' Constructor

#Region " Command Actions "

    Private Sub OnScheduleProcess(ByVal o As Object)
        ' `DirectCast` needs the command parameter to be a boxed `BatchGroups` value; any other
        ' type throws.
        RaiseEvent OnScheduleTask(DirectCast(o, Model.Lookup.BatchGroups))
    End Sub

    Private Sub OnRestartProcess(ByVal o As Object)
        ' A running group cannot be restarted, so the user gets a warning and the parent is not
        ' called.
        If m_ProcessGroup.IsCurrentlyRunning Then
            ShowMessageBox(StringTable.ProcessPictures.RestartProcess, "Unable To Start Process", MessageBoxButton.OK, MessageBoxImage.Warning, Nothing, False)
        Else
            m_Parent.RestartProcess(DirectCast(o, Model.Lookup.BatchGroups), Nothing)
        End If
    End Sub

    Private Shared Sub OnBackNavigate(ByVal o As Object)
        ' Publishes the navigation event with a Nothing payload.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(Nothing)
    End Sub

#End Region 'Command Actions

End Class
