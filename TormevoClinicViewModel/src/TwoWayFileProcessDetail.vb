' Builds a status summary for one batch process group that moves a file through four steps:
' create, transmit via FTP, receive and process. The constructor takes the latest log for each
' step, and SetPictureColors turns those logs into nullable status codes.
' CreateCurrentBatchLogList reads those codes, so it must run second, and collects the logs of the
' chain of completed steps. BatchProcessLogs exposes that chain as an array.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Collections.Generic

Public Class TwoWayFileProcessDetail
    Inherits ViewModelBase

#Region "Member variables"
    Private m_CreateFileLog As Tormevo.Model.BatchProcessLog
    Private m_TransmitFileLog As Tormevo.Model.BatchProcessLog
    Private m_ReceiveFileLog As Tormevo.Model.BatchProcessLog
    Private m_ProcessFileLog As Tormevo.Model.BatchProcessLog
    Private m_BatchProcessLogs As List(Of BatchProcessLog)

#End Region

#Region "Properties, getters/setters"
    Public Property FileDisplayText As String

    Public Property StartLocationText As String

    Public Property EndLocationText As String

    ''' <summary>
    ''' Each status starts at 0 and keeps that value whenever SetPictureColors skips its step.
    ''' </summary>
    Public Property CreateFileStatus As Integer? = 0

    Public Property TransmitViaFTPStatus As Integer? = 0

    Public Property ReceiveFileStatus As Integer? = 0

    Public Property ProcessFileStatus As Integer? = 0

    Public ReadOnly Property BatchProcessLogs As BatchProcessLog()
        Get
            ' ToArray returns a new array, so callers cannot change the internal list through it.
            Return Me.m_BatchProcessLogs.ToArray
        End Get
    End Property

#End Region
    ' Constructor 

    Public Sub New(processGroup As BatchProcessGroup)
        ' A missing group is rejected with an ArgumentException before any log is read.
        If processGroup Is Nothing Then Throw New ArgumentException("Null parameter: processGroup")
        ' Any of these fields may be Nothing when the group has no log for that step; the code
        ' below checks for that.
        m_CreateFileLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.CreateFile)
        m_TransmitFileLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.TransmitFileViaFTP)
        m_ReceiveFileLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.ReceiveFile)
        m_ProcessFileLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.ProcessIncomingFile)

        'this method determines processing start datetime and uses that timestamp to determine passed through steps
        SetPictureColors()
        CreateCurrentBatchLogList()
    End Sub

#Region "Methods"
    ''' <summary>
    ''' this method determines processing start datetime and uses that timestamp to determine passed through steps
    ''' </summary>
    Private Sub SetPictureColors()
        ' Without a create log no status is set, so all four stay 0.
        If m_CreateFileLog IsNot Nothing Then
            CreateFileStatus = DetermineProcessStatus(m_CreateFileLog)
            ' A later step counts only if it started strictly after the create step. A log from an
            ' earlier cycle, such as a transmit started before the current create, is ignored and
            ' its status stays 0.
            If m_TransmitFileLog IsNot Nothing AndAlso m_TransmitFileLog.ProcessStartDateTime > m_CreateFileLog.ProcessStartDateTime Then TransmitViaFTPStatus = DetermineProcessStatus(m_TransmitFileLog)
            If m_ReceiveFileLog IsNot Nothing AndAlso m_ReceiveFileLog.ProcessStartDateTime > m_CreateFileLog.ProcessStartDateTime Then ReceiveFileStatus = DetermineProcessStatus(m_ReceiveFileLog)
            If m_ProcessFileLog IsNot Nothing AndAlso m_ProcessFileLog.ProcessStartDateTime > m_CreateFileLog.ProcessStartDateTime Then ProcessFileStatus = DetermineProcessStatus(m_ProcessFileLog)
        End If
    End Sub
    ''' <summary>
    ''' sets status based on the BatchProcessLog properties
    ''' </summary>
    ''' <param name="log">BatchProcessLog</param>
    Private Shared Function DetermineProcessStatus(log As Tormevo.Model.BatchProcessLog) As Integer?
        Dim returnStatus As Integer?
        ' A null log, or one not executed on schedule, counts as NOT_YET_RUN.
        If log IsNot Nothing AndAlso log.ExecutedOnSchedule Then
            If log.IsCurrentlyRunning Then
                ' A step that is still running is also reported as NOT_YET_RUN; only finished
                ' steps become SUCCESSFUL or FAILED.
                returnStatus = ProcessStatusEnum.NOT_YET_RUN
            Else
                returnStatus = If(log.IsSuccessful, ProcessStatusEnum.SUCCESSFUL, ProcessStatusEnum.FAILED)
            End If
        Else
            'not run?
            returnStatus = ProcessStatusEnum.NOT_YET_RUN
        End If
        Return returnStatus
    End Function
    ''' <summary>
    ''' each log is BatchProcessLog contains indicators for each file processing step
    ''' </summary>
    ''' <remarks>each log is BatchProcessLog contains indicators for each file processing step</remarks>
    Private Sub CreateCurrentBatchLogList()
        ' The list is rebuilt from scratch and always holds a leading run of the step sequence.
        m_BatchProcessLogs = New List(Of BatchProcessLog)
        'If nothing - either not run or no processing
        If (
                CreateFileStatus = ProcessStatusEnum.SUCCESSFUL OrElse _
                CreateFileStatus = ProcessStatusEnum.FAILED
            ) Then
            m_BatchProcessLogs.Add(New BatchProcessLog(m_CreateFileLog))
            ' A step is added only when it has finished and the step before it succeeded. For
            ' example, create SUCCESSFUL, transmit FAILED and receive SUCCESSFUL gives two
            ' entries, because receive needs a successful transmit.
            If _
                CreateFileStatus = ProcessStatusEnum.SUCCESSFUL AndAlso _
                (
                    TransmitViaFTPStatus = ProcessStatusEnum.SUCCESSFUL OrElse _
                    TransmitViaFTPStatus = ProcessStatusEnum.FAILED
                ) _
                Then m_BatchProcessLogs.Add(New BatchProcessLog(m_TransmitFileLog))

            If TransmitViaFTPStatus = ProcessStatusEnum.SUCCESSFUL AndAlso
                (
                    ReceiveFileStatus = ProcessStatusEnum.SUCCESSFUL OrElse _
                    ReceiveFileStatus = ProcessStatusEnum.FAILED
                ) Then m_BatchProcessLogs.Add(New BatchProcessLog(m_ReceiveFileLog))

            If ReceiveFileStatus = ProcessStatusEnum.SUCCESSFUL AndAlso _
                (
                    ProcessFileStatus = ProcessStatusEnum.SUCCESSFUL OrElse _
                    ProcessFileStatus = ProcessStatusEnum.FAILED
                ) Then m_BatchProcessLogs.Add(New BatchProcessLog(m_ProcessFileLog))
        End If
    End Sub

#End Region

End Class
