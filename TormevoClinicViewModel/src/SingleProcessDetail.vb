Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Collections.Generic

Public Class SingleProcessDetail
    Private m_CalculationLog As Model.BatchProcessLog
    Private m_DownloadEBTExceptionLog As Model.BatchProcessLog
    Private m_ProcessEBTExceptionLog As Model.BatchProcessLog
    Private m_BatchProcessLogs As List(Of BatchProcessLog)
    Private m_ReadMQLog As Model.BatchProcessLog
    Private m_ParseMQMessageLog As Model.BatchProcessLog
    Private m_UpdateDBLog As Model.BatchProcessLog

    ''' <summary>
    '''  Constructor to be used for Download Produce Counts &amp; Download Clinic Budget Categories
    ''' </summary>
    ''' <param name="processGroup"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal processGroup As BatchProcessGroup)

        If processGroup Is Nothing Then
            Throw New ArgumentException("Null parameter: processGroup")
        End If

        ' Get the calculation log
        m_CalculationLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.Calculation)

        ' Falls back to the spreadsheet calculation step when no regular calculation log exists.
        If m_CalculationLog Is Nothing Then
            m_CalculationLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.CalculationFromSpreadsheet)
        End If

        ' Exception logs are read only when there is no calculation log, so a group shows either
        ' calculation or exception steps, never both.
        If m_CalculationLog Is Nothing Then
            m_DownloadEBTExceptionLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.RetrieveExceptions)
            m_ProcessEBTExceptionLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.ProcessExceptions)
        End If

        ' This order is required because CreateCurrentBatchLogList reads the ProcessStatus set
        ' here.
        SetPictureColors()
        CreateCurrentBatchLogList()
    End Sub

    ''' <summary>
    ''' Constructor to be used for Scan Messages
    ''' </summary>
    ''' <param name="processGroup"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal processGroup As BatchProcessGroup, ByVal CalcProcess As Boolean)
        If processGroup Is Nothing Then
            Throw New ArgumentException("Null parameter: processGroup")
        End If
        ' Get the Process data.
        m_ReadMQLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.ReadMQMessage)
        m_ParseMQMessageLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.ParseMQMessage)
        m_UpdateDBLog = processGroup.GetLatestBatchProcessLogByStep(BatchProcessSteps.CalculationFromSpreadsheet)
        If m_ReadMQLog IsNot Nothing Then
            ReadFromMQStatus = DetermineProcessStatus(m_ReadMQLog)
            ' A later step counts only if it started after the previous step, so a log left from
            ' an earlier run keeps its status at 0.
            If (m_ParseMQMessageLog IsNot Nothing) AndAlso (m_ParseMQMessageLog.ProcessStartDateTime > m_ReadMQLog.ProcessStartDateTime) Then
                ParseMQMessageStatus = DetermineProcessStatus(m_ParseMQMessageLog)
                If (m_UpdateDBLog IsNot Nothing) AndAlso (m_UpdateDBLog.ProcessStartDateTime > m_ParseMQMessageLog.ProcessStartDateTime) Then
                    UpdateToDBStatus = DetermineProcessStatus(m_UpdateDBLog)
                End If
            End If
        End If
        ' Overall success needs both read and update to succeed, and a read, parse or update
        ' failure means failure.
        If (ReadFromMQStatus = 1) AndAlso (UpdateToDBStatus = 1) Then
            ProcessStatus = 1
        ElseIf (ReadFromMQStatus = 2) OrElse (ParseMQMessageStatus = 2) OrElse (UpdateToDBStatus = 2) Then
            ProcessStatus = 2
        Else
            ProcessStatus = 0
        End If
        '' Create a list of BatchProcessLogs between MainCalculation and Calculation, these lists are used to generate the log file
        m_BatchProcessLogs = New List(Of BatchProcessLog)
        ' Logs are added as a chain: a step's log is included only if the step before it succeeded
        ' and this step has finished.
        If (ReadFromMQStatus = 1) OrElse (ReadFromMQStatus = 2) Then
            m_BatchProcessLogs.Add(New BatchProcessLog(m_ReadMQLog))
            If ReadFromMQStatus = 1 AndAlso (ParseMQMessageStatus = 1 OrElse ParseMQMessageStatus = 2) Then
                m_BatchProcessLogs.Add(New BatchProcessLog(m_ParseMQMessageLog))
                If ParseMQMessageStatus = 1 AndAlso (UpdateToDBStatus = 1 OrElse UpdateToDBStatus = 2) Then
                    m_BatchProcessLogs.Add(New BatchProcessLog(m_UpdateDBLog))
                End If
            End If
        End If
    End Sub


#Region ""
    Private Sub SetPictureColors()
        ' If neither log exists, ProcessStatus keeps its initial 0.
        If m_CalculationLog IsNot Nothing Then
            ProcessStatus = DetermineProcessStatus(m_CalculationLog)
        ElseIf m_DownloadEBTExceptionLog IsNot Nothing Then
            ProcessStatus = DetermineProcessStatus(m_DownloadEBTExceptionLog)
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 for a missing log, a log not run on schedule, or a running step. A null
    ''' IsSuccessful counts as failure (2).
    ''' </summary>
    Private Shared Function DetermineProcessStatus(ByVal log As Model.BatchProcessLog) As Integer?
        If log IsNot Nothing AndAlso log.ExecutedOnSchedule Then
            If log.IsCurrentlyRunning Then
                Return 0
            Else
                Return If(log.IsSuccessful.GetValueOrDefault(), 1, 2)
            End If
        End If

        Return 0

    End Function

    Private Sub CreateCurrentBatchLogList()
        '' Create a list of BatchProcessLogs between MainCalculation and Calculation, these lists are used to generate the log file
        m_BatchProcessLogs = New List(Of BatchProcessLog)

        If m_CalculationLog IsNot Nothing Then
            ' A calculation that is still running, or not run on schedule, adds no log.
            If ProcessStatus = 1 OrElse ProcessStatus = 2 Then
                m_BatchProcessLogs.Add(New BatchProcessLog(m_CalculationLog))
            End If
        ElseIf m_DownloadEBTExceptionLog IsNot Nothing Then
            ' The download log is added whatever its status. The processing log is optional.
            m_BatchProcessLogs.Add(New BatchProcessLog(m_DownloadEBTExceptionLog))
            If m_ProcessEBTExceptionLog IsNot Nothing Then
                m_BatchProcessLogs.Add(New BatchProcessLog(m_ProcessEBTExceptionLog))
            End If
        End If
    End Sub

#End Region

#Region "Process status indicators"

    ' Enable the 2 void processes "Read Scan/Void Messages from Queue" and "Parse Scan/Void Messages from Queue"
    Public Property ProcessDescriptionText As String            ' Possible values: "<process name>" "<process name>: <file name>" "<process name>: EXCEPTION"
    Public Property ProcessStatus As Integer? = 0               ' Process Status: Current Processing: Completed Successfully: Completed with Errors
    Public Property UpdateToDBStatus As Integer? = 0            ' Possible values 0=Current Processing; 1=Completed Successfully; 2=Completed with Error
    Public Property ReadFromMQStatus As Integer? = 0            ' Possible values 0=Current Processing; 1=Completed Successfully; 2=Completed with Error
    Public Property ParseMQMessageStatus As Integer? = 0        ' Possible values 0=Current Processing; 1=Completed Successfully; 2=Completed with Error

    Public ReadOnly Property BatchProcessLogs() As BatchProcessLog()
        Get
            ' Returns a new array, so callers cannot change the internal list.
            Return m_BatchProcessLogs.ToArray()
        End Get
    End Property

#End Region

End Class
