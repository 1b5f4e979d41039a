Namespace Tormevo.Model

    ''' <summary>
    ''' Batch process log record, as the view models read it.
    ''' </summary>
    Public Class BatchProcessLog
        Inherits ModelBase

        Public Property BatchFileName As String
        Public Property BatchProcessErrorID As Integer
        Public Property BatchProcessErrorName As Object
        Public Property BatchProcessID As Integer
        Public Property BatchProcessName As String
        Public Property CountOfRecordsInFile As String
        Public Property Duration As String
        Public Property ExecutedOnSchedule As String
        Public Property InnerExceptionText As String
        Public Property IsCurrentlyRunning As Boolean
        Public Property IsSuccessful As Boolean

    End Class

End Namespace
