Namespace Tormevo.Model

    ''' <summary>
    ''' Batch process log record, as the view models read it.
    ''' </summary>
    Public Class BatchProcessLog
        Inherits ModelBase

        Public Property BatchFileName As String
        Public Property BatchProcessErrorID As Integer?
        Public Property BatchProcessErrorName As String
        Public Property BatchProcessID As Integer
        Public Property BatchProcessName As String
        Public Property CountOfRecordsInFile As Integer?
        Public Property ExecutedOnSchedule As Boolean
        Public Property InnerExceptionText As String
        Public Property IsCurrentlyRunning As Boolean
        Public Property IsSuccessful As Boolean?
        Public Property ProcessEndDateTime As Date?
        Public Property ProcessStartDateTime As Date

        ''' <summary>How long the run took; Nothing while it has not ended.</summary>
        Public ReadOnly Property Duration As TimeSpan?
            Get
                If Not ProcessEndDateTime.HasValue Then Return Nothing
                Return ProcessEndDateTime.Value - ProcessStartDateTime
            End Get
        End Property

        ''' <summary>A run time as "12m 5s 30ms"; empty for Nothing.</summary>
        Public Shared Function FormatTimespan(Duration As TimeSpan?) As String
            If Not Duration.HasValue Then Return String.Empty
            Return $"{Math.Floor(Duration.Value.TotalMinutes)}m {Duration.Value.Seconds}s {Duration.Value.Milliseconds}ms"
        End Function

    End Class

End Namespace
