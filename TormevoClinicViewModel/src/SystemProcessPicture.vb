''' <summary>
''' View model for one system process. It pairs a batch process group with the automated task found
''' by the system process ID when the object is built. From these it reports whether the process
''' ran, the latest run time, the run length and a status code. The constructor must store both
''' arguments before calling `Initialize`, because the lookup reads `m_SystemProcess.ID`.
''' </summary>
Public Class SystemProcessPicture
    Inherits ViewModelBase

    ''' <summary>
    ''' Nothing when no automated task exists for this system process; looked up once and never
    ''' refreshed.
    ''' </summary>
    Private m_AutomatedProcessingTask As Model.AutomatedProcessingTask

#Region " Public "

    Public Event OnScheduleTask(ByVal o As Model.Lookup.SystemProcess)

#End Region ' Public 

#Region " Private Members "

    Private Property m_ProcessGroup() As Model.BatchProcessGroup

    Private Property m_SystemProcess() As Model.Lookup.SystemProcess

#End Region 'Private Members

#Region " Logical Properties "

    Public ReadOnly Property ProcessName() As String
        Get
            Return m_ProcessGroup.Name
        End Get
    End Property

    Public ReadOnly Property ProcessRan() As Boolean
        Get
            ' Counts as run when there is a group start time, or when an automated task merely
            ' exists.
            If (m_ProcessGroup.ProcessStartDateTime.HasValue OrElse m_AutomatedProcessingTask IsNot Nothing) Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property LastRanDate() As String
        Get
            If (m_AutomatedProcessingTask IsNot Nothing) Then
                If (m_ProcessGroup.ProcessStartDateTime.HasValue) Then
                    ' Returns the later of the two times in the culture's "g" short date/time
                    ' format. A task at 10:00 against a group start at 09:00 returns the task
                    ' time; equal times return the group start, because `CompareTo` must be
                    ' greater than 0.
                    If (m_AutomatedProcessingTask.LastExecutionDate.CompareTo(m_ProcessGroup.ProcessStartDateTime.Value) > 0) Then
                        Return m_AutomatedProcessingTask.LastExecutionDate.ToString("g")
                    Else
                        Return m_ProcessGroup.ProcessStartDateTime.Value.ToString("g")
                    End If
                Else
                    Return m_AutomatedProcessingTask.LastExecutionDate.ToString("g")
                End If
            Else

                If (m_ProcessGroup.ProcessStartDateTime.HasValue) Then
                    Return m_ProcessGroup.ProcessStartDateTime.Value.ToString("g")
                Else
                    ' Nothing when neither source has a time.
                    Return Nothing
                End If

            End If
        End Get
    End Property

    Public ReadOnly Property LastRanDuration() As String
        Get
            If (m_ProcessGroup.FullDuration.HasValue) Then
                ' The whole minutes, hours included, and the Seconds part are shown. For example,
                ' 1:03:27.450 shows as "63m 27".
                Return String.Format("{0}m {1}", CLng(Math.Truncate(m_ProcessGroup.FullDuration.Value.TotalMinutes)), m_ProcessGroup.FullDuration.Value.Seconds, m_ProcessGroup.FullDuration.Value.Milliseconds)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ProcessStatus() As Integer?
        Get
            ' Off-schedule or running groups report 0. Otherwise `If` treats a Nothing
            ' `IsSuccessful` as False, so an unknown result shows 2, unlike the other pictures,
            ' which show 0 for it.
            If (m_ProcessGroup.ExecutedOnSchedule) Then
                If (m_ProcessGroup.IsCurrentlyRunning) Then
                    Return 0
                Else
                    Return If(m_ProcessGroup.IsSuccessful, 1, 2)
                End If
            End If

            Return 0
        End Get
    End Property

    Public ReadOnly Property SystemProcess() As Model.Lookup.SystemProcess
        Get
            Return m_SystemProcess
        End Get
    End Property

#End Region 'Logical Properties

#Region " Constructors "

    Public Sub New(ByVal processGroup As Model.BatchProcessGroup, ByVal systemProcess As Model.Lookup.SystemProcess)
        m_ProcessGroup = processGroup
        m_SystemProcess = systemProcess
        ' `Initialize` needs `m_SystemProcess` already set and not Nothing.
        Initialize()
    End Sub

#End Region 'Constructors

#Region " Initialization "

    Private Sub Initialize()
        m_AutomatedProcessingTask = Model.AutomatedProcessingTask.GetAutomatedTaskBySystemprocessID(m_SystemProcess.ID)
    End Sub

#End Region 'Initialization

End Class
