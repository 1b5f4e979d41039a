Namespace Tormevo.Model

    ''' <summary>
    ''' Automated processing task record, as the view models read it.
    ''' </summary>
    Public Class AutomatedProcessingTask
        Inherits ModelBase

        Public Property AutomatedProcessingTypeID As Integer
        Public Property DayOfMonth As Integer
        Public Property EndTime As TimeSpan
        Public Property FormulaSupplierID As Integer?
        Public Property IsEnabled As Boolean
        Public Property IsMultithreadingUtilized As Boolean
        Public Property IsOnlyExecuteOnceADay As Boolean
        Public Property IsOnlyExecuteOnceAMonth As Boolean
        Public Property IsRestartableProcessVisible As Boolean?
        Public Property LastExecutionDate As Date
        Public Property StartTime As TimeSpan
        Public Property SystemProcessID As Integer?
        Public Property TaskName As String
        Public Property ctBatchGroupID As Integer?


        Public Shared Function GetAllAutomatedProcessingTasks() As List(Of AutomatedProcessingTask)
            Return DataServicesFactory.GetCommonDataservice().GetAutomatedProcessingTasks()
        End Function

        ''' <summary>The task that runs the batch group; Nothing when none is set up.</summary>
        Public Shared Function GetAutomatedTaskByBatchGroupID(BatchGroup As Lookup.BatchGroups) As AutomatedProcessingTask
            Return GetAllAutomatedProcessingTasks().FirstOrDefault(Function(t) t.ctBatchGroupID = BatchGroup)
        End Function

        ''' <summary>The task that sends the formula supplier its rebate files; Nothing when none is set up.</summary>
        Public Shared Function GetAutomatedProcessBySupplier(FormulaSupplierID As Integer) As AutomatedProcessingTask
            Return GetAllAutomatedProcessingTasks().FirstOrDefault(Function(t) t.FormulaSupplierID = FormulaSupplierID)
        End Function

        ''' <summary>The task that runs the system process; Nothing when none is set up.</summary>
        Public Shared Function GetAutomatedTaskBySystemprocessID(SystemProcessID As Integer) As AutomatedProcessingTask
            Return GetAllAutomatedProcessingTasks().FirstOrDefault(Function(t) t.SystemProcessID = SystemProcessID)
        End Function

        ''' <summary>Stores the task; returns its ID.</summary>
        Public Function Save() As Integer
            ID = DataServicesFactory.GetCommonDataservice().SaveAutomatedProcessingTask(Me)
            Return ID
        End Function

    End Class

End Namespace
