''' <summary>
''' Picks a process group's latest batch logs for a create-and-send or receive-and-process flow,
''' scores them and lists those to show. SetPictureColors must run before CreateCurrentBatchLogList,
''' which reads its statuses. DetermineProcessStatus gives 0 for a missing, unscheduled or running
''' log, 1 for success and 2 for failure. Without a create log all statuses stay 0, and transmit is
''' scored only if it started after create. The list holds the create log when its status is 1 or 2,
''' then the transmit log if create was 1 and transmit is 1 or 2, then any exception log found.
''' </summary>
Public Class FileProcessDetail
    Inherits ViewModelBase

#Region " Inner Enum "

    ''' <summary>
    ''' The types of process controls so that the view can select which template it needs to show.
    ''' </summary>
    Public Enum FileProcessType
        CreateAndSendFile = 0
        ReceiveAndProcessFile = 1
    End Enum

#End Region

#Region " Variables "

    Private m_CreateFileLog As Model.BatchProcessLog
    Private m_TrasmitFileLog As Model.BatchProcessLog
    Private m_ExceptionFileLog As Model.BatchProcessLog
    Private m_BatchProcessLogs As List(Of BatchProcessLog)

#End Region

#Region " Properties "

    Public Property FileDisplayText As String
    Public Property StartLocationText As String
    Public Property EndLocationText As String

    Public Property CreateFileStatus As Integer? = 0
    Public Property TransmitViaFTPStatus As Integer? = 0
    Public Property ProcessExceptionStatus As Integer? = 0

    Public ReadOnly Property BatchProcessLogs As BatchProcessLog()
        Get
            Return m_BatchProcessLogs.ToArray
        End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(processGroup As Model.BatchProcessGroup, processType As FileProcessType)
        If processGroup Is Nothing Then
            Throw New ArgumentException("Null parameter: processGroup")
        End If

        If processType = FileProcessType.CreateAndSendFile Then
            m_CreateFileLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.CreateFile)
            m_TrasmitFileLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.TransmitFile)
            If m_TrasmitFileLog Is Nothing OrElse Not m_TrasmitFileLog.ProcessEndDateTime.HasValue Then
                m_ExceptionFileLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.ProcessException)
            Else
                m_ExceptionFileLog = processGroup.GetLatestBatchProcessLogByStepWhichIsNewerThan(Model.Lookup.BatchProcessSteps.ProcessException, m_TrasmitFileLog.ProcessEndDateTime.Value)
            End If
        ElseIf processType = FileProcessType.ReceiveAndProcessFile Then
            m_CreateFileLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.ReceiveFile)
            m_TrasmitFileLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.ProcessBatchFile)
            'As of now we don't have any thing to show for c_None step type processes.
        End If

        SetPictureColors()
        CreateCurrentBatchLogList()
    End Sub

#End Region

#Region " Private Methods "

    Private Sub SetPictureColors()
        If m_CreateFileLog IsNot Nothing Then
            Me.CreateFileStatus = DetermineProcessStatus(m_CreateFileLog)

            If m_TrasmitFileLog IsNot Nothing AndAlso m_TrasmitFileLog.ProcessStartDateTime > m_CreateFileLog.ProcessStartDateTime Then
                Me.TransmitViaFTPStatus = DetermineProcessStatus(m_TrasmitFileLog)
            End If

            If m_ExceptionFileLog IsNot Nothing Then
                Me.ProcessExceptionStatus = DetermineProcessStatus(m_ExceptionFileLog)
            End If
        End If
    End Sub

    Private Shared Function DetermineProcessStatus(log As Model.BatchProcessLog) As Integer?
        If log IsNot Nothing AndAlso log.ExecutedOnSchedule Then
            If log.IsCurrentlyRunning Then
                Return 0
            Else
                Return If(log.IsSuccessful, 1, 2)
            End If
        Else
            Return 0
        End If
    End Function

    Private Sub CreateCurrentBatchLogList()
        m_BatchProcessLogs = New List(Of BatchProcessLog)
        Dim isBatchCreated As Boolean? = If((CreateFileStatus = 1), True, If((CreateFileStatus = 2), True, If(IsNothing(CreateFileStatus), Nothing, Nothing)))
        If isBatchCreated Then
            m_BatchProcessLogs.Add(New BatchProcessLog(m_CreateFileLog))
            Dim isBatchTransmitted As Boolean? = If((CreateFileStatus = 1), True, If(IsNothing(CreateFileStatus), Nothing, Nothing))
            If isBatchTransmitted.HasValue AndAlso isBatchTransmitted Then
                Dim hasTransmitStarted As Boolean? = If((TransmitViaFTPStatus = 1), True, If((TransmitViaFTPStatus = 2), True, If(IsNothing(TransmitViaFTPStatus), Nothing, Nothing)))
                If hasTransmitStarted Then
                    m_BatchProcessLogs.Add(New BatchProcessLog(m_TrasmitFileLog))
                End If
            End If

            If m_ExceptionFileLog IsNot Nothing Then
                m_BatchProcessLogs.Add(New BatchProcessLog(m_ExceptionFileLog))
            End If
        End If
    End Sub

#End Region

End Class
