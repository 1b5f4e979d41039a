Namespace Tormevo.Model

    ''' <summary>
    ''' Automated processing task record, as the view models read it.
    ''' </summary>
    Public Class AutomatedProcessingTask
        Inherits ModelBase

        Public Property AutomatedProcessingTypeID As Integer
        Public Property DayOfMonth As Integer
        Public Property EndTime As Date
        Public Property IsEnabled As Boolean
        Public Property IsMultithreadingUtilized As Boolean
        Public Property IsOnlyExecuteOnceADay As Boolean
        Public Property IsOnlyExecuteOnceAMonth As Boolean
        Public Property IsRestartableProcessVisible As Boolean
        Public Property LastExecutionDate As Date
        Public Property StartTime As Date
        Public Property TaskName As String
        Public Property ctBatchGroupID As Integer?

    End Class

End Namespace
