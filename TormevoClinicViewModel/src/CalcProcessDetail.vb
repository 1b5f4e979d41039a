' Turns the latest read, calculation and update batch logs of a process group into numeric
' statuses for display, plus a list of the logs that belong to the current run. The constructor
' fetches the three logs, SetPictureColors derives each step status and the overall
' XRProcessStatus, and CreateCurrentBatchLogList then picks logs from those statuses. Status 0
' means not run, running or not counted, 1 means success and 2 means failure.
Imports Tormevo.Model

Public Class CalcProcessDetail
    Inherits ViewModelBase

    Private m_ReadDBLog As Model.BatchProcessLog
    Private m_CalculationLog As Model.BatchProcessLog
    Private m_UpdateDBLog As Model.BatchProcessLog
    Private m_BatchProcessLogs As List(Of BatchProcessLog)

    Property ProcessDescriptionText As String

    Property UpdateToDBStatus As Integer?
    Property ReadFromDBStatus As Integer?
    Property CalcProcessStatus As Integer?
    Property XRProcessStatus As Integer?

    Public ReadOnly Property BatchProcessLogs As BatchProcessLog()
        Get
            ' ToArray returns a new array on each call, so callers cannot change the internal
            ' list.
            Return m_BatchProcessLogs.ToArray()
        End Get
    End Property

    Public Sub New(ByVal processGroup As Model.BatchProcessGroup)
        UpdateToDBStatus = 0
        ReadFromDBStatus = 0
        CalcProcessStatus = 0
        XRProcessStatus = 0

        If processGroup Is Nothing Then
            Throw New ArgumentException("Null parameter: processGroup")
        End If

        m_ReadDBLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.ReadDB)
        m_CalculationLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.Calculation)
        m_UpdateDBLog = processGroup.GetLatestBatchProcessLogByStep(Model.Lookup.BatchProcessSteps.UpdateDB)

        'Set the Needed picture colors
        SetPictureColors()
        ' Must run after SetPictureColors, because the list is chosen from the statuses it sets.
        CreateCurrentBatchLogList()

    End Sub

    Private Sub SetPictureColors()
        'Set the Needed picture colors
        If m_ReadDBLog IsNot Nothing Then
            ReadFromDBStatus = DetermineProcessStatus(m_ReadDBLog)

            'if the calc log is null or not newer than the read log return
            If m_CalculationLog Is Nothing OrElse m_CalculationLog.ProcessStartDateTime <= m_ReadDBLog.ProcessStartDateTime Then

            Else
                ' A calculation log that started at or before the read log belongs to an earlier
                ' run and leaves CalcProcessStatus at 0. The update log is checked against the
                ' calculation log the same way.
                CalcProcessStatus = DetermineProcessStatus(m_CalculationLog)

                'if the update log is null or not newer than the calc log return
                If m_UpdateDBLog Is Nothing OrElse m_UpdateDBLog.ProcessStartDateTime <= m_CalculationLog.ProcessStartDateTime Then

                Else
                    UpdateToDBStatus = DetermineProcessStatus(m_UpdateDBLog)
                End If
            End If
        End If

        ' The overall status is 1 only when both read and update succeeded, and 2 when read,
        ' calculation or update failed.
        If ReadFromDBStatus = 1 AndAlso UpdateToDBStatus = 1 Then
            XRProcessStatus = 1
        ElseIf ReadFromDBStatus = 2 OrElse CalcProcessStatus = 2 OrElse UpdateToDBStatus = 2 Then
            XRProcessStatus = 2
        Else
            ' Reached, for example, when read and calculation are 1 but update is still 0 because
            ' its log is running, missing or not newer.
            XRProcessStatus = 0
        End If
    End Sub

    Private Shared Function DetermineProcessStatus(ByVal log As Model.BatchProcessLog) As Integer?
        ' A missing log, one not executed on schedule, or one still running gives 0. A finished
        ' log gives 1 when IsSuccessful is True and 2 when it is False or empty.
        If log IsNot Nothing AndAlso log.ExecutedOnSchedule Then
            If log.IsCurrentlyRunning Then
                Return 0
            Else
                Return If(log.IsSuccessful.GetValueOrDefault, 1, 2)
            End If
        Else
            Return 0
        End If
    End Function

    Private Sub CreateCurrentBatchLogList()
        ' Adds logs in step order and stops after the first step that is not 1, so a failed step
        ' is listed but the steps after it are not. For example, read 1 and calculation 2 give two
        ' entries. A status of 1 or 2 implies its log was found, so Nothing is never wrapped.
        m_BatchProcessLogs = New List(Of BatchProcessLog)

        If ReadFromDBStatus = 1 OrElse ReadFromDBStatus = 2 Then
            m_BatchProcessLogs.Add(New BatchProcessLog(m_ReadDBLog))
            If ReadFromDBStatus = 1 Then
                If CalcProcessStatus = 1 OrElse CalcProcessStatus = 2 Then
                    m_BatchProcessLogs.Add(New BatchProcessLog(m_CalculationLog))
                    If CalcProcessStatus = 1 Then
                        If UpdateToDBStatus = 1 OrElse UpdateToDBStatus = 2 Then
                            m_BatchProcessLogs.Add(New BatchProcessLog(m_UpdateDBLog))
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
