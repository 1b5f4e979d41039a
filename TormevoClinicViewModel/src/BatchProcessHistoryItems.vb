Imports Tormevo.Model

''' <summary>
''' Display row for one batch run; the parameterless constructor leaves every field at its
''' default.
''' </summary>
Public Class BatchProcessHistoryItems


    Public Property ProcessDate As Date

    Public Property IsSuccessful As Boolean

    Public Property ErrorDescription As String

    Public Property Duration As String

    Public Property CountOfRecordsInFile As Integer


    Public Sub New()
    End Sub

    Public Sub New(historyItem As BatchProcessGroup.BatchProcessHistoryItem)
        Me.ProcessDate = historyItem.ProcessStartTime
        ' A missing IsSuccessful counts as a failed run.
        Me.IsSuccessful = historyItem.IsSuccessful.HasValue AndAlso historyItem.IsSuccessful.Value
        Me.ErrorDescription = historyItem.ErrorDescription

        ' The whole minutes, hours included, and the second and millisecond parts are shown, so
        ' a run of 1h 2m 3.004s displays as "62m 3s 4ms" and a missing duration stays Nothing.
        If historyItem.Duration.HasValue Then _
            Me.Duration = $"{CLng(Math.Truncate(historyItem.Duration.Value.TotalMinutes))}m {historyItem.Duration.Value.Seconds}s {historyItem.Duration.Value.Milliseconds}ms"

        ' A missing count stays 0.
        If historyItem.CountOfRecordsInFile.HasValue Then Me.CountOfRecordsInFile = historyItem.CountOfRecordsInFile.Value
    End Sub

End Class
