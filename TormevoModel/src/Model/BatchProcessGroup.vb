Namespace Tormevo.Model

    ''' <summary>
    ''' A group of batch processes run together, as the process dashboards show it.
    ''' </summary>
    Public Class BatchProcessGroup
        Inherits ModelBase

        ''' <summary>
        ''' One past run of the group, for the process history lists.
        ''' </summary>
        ''' <summary>One past run of the batch process, as its history list shows it.</summary>
        Public Class BatchProcessHistoryItem
            Public Property BatchProcessID As Integer
            Public Property ProcessStartTime As Date
            Public Property IsSuccessful As Boolean?
            Public Property ErrorDescription As String
            Public Property FileName As String
            Public Property Duration As TimeSpan?
            Public Property CountOfRecordsInFile As Integer?
        End Class

        Public Property BatchProcessHistoryItems As List(Of BatchProcessHistoryItem)
        Public Property BatchProcessLogs As List(Of BatchProcessLog)
        Public Property ExecutedOnSchedule As String
        Public Property FullDuration As Object
        Public Property IsCurrentlyRunning As Boolean
        Public Property IsSuccessful As Boolean
        Public Property Name As String
        Public Property BatchGroupID As Integer?
        Public Property SystemProcessID As Integer?
        Public Property ProcessStartDateTime As Date?
        Public Property ProcessEndDateTime As Date?
        ''' <summary>The groups under this one: an overview holds flow groups, a flow holds batch groups.</summary>
        Public Property ProcessGroups As List(Of BatchProcessGroup)

        ''' <summary>The manufacturer whose rebate files the next restart processes.</summary>
        Public Shared Property FormulaSupplier As FormulaSupplier

        Public Function GetBatchProcessGroup(BatchGroupID As Integer) As BatchProcessGroup
            Return If(ProcessGroups, New List(Of BatchProcessGroup)).FirstOrDefault(Function(g) g.BatchGroupID.GetValueOrDefault() = BatchGroupID)
        End Function

        Public Function GetFlowProcessGroup(SystemProcessID As Integer) As BatchProcessGroup
            Return If(ProcessGroups, New List(Of BatchProcessGroup)).FirstOrDefault(Function(g) g.SystemProcessID.GetValueOrDefault() = SystemProcessID)
        End Function

        ''' <summary>The last log written for the step (the step is the log's batch process); Nothing when it never ran.</summary>
        Public Function GetLatestBatchProcessLogByStep(BatchProcessStepID As Integer) As BatchProcessLog
            Return StepLogs(BatchProcessStepID).LastOrDefault()
        End Function

        Public Function GetLatestBatchProcessLogByStepWhichIsNewerThan(BatchProcessStepID As Integer, NewerThan As Date) As BatchProcessLog
            Return StepLogs(BatchProcessStepID).LastOrDefault(Function(l) l.CreatedDate > NewerThan)
        End Function

        Private Function StepLogs(BatchProcessStepID As Integer) As IEnumerable(Of BatchProcessLog)
            Return If(BatchProcessLogs, New List(Of BatchProcessLog)).Where(Function(l) l.BatchProcessID = BatchProcessStepID).OrderBy(Function(l) l.CreatedDate)
        End Function

        ''' <summary>Runs the group's batch processes again (for rebate files, those of FormulaSupplier).</summary>
        Public Shared Sub RestartProcess(BatchGroupID As Integer)
            DataServicesFactory.GetCommonDataservice().RestartBatchProcessGroup(BatchGroupID, If(FormulaSupplier Is Nothing, 0, FormulaSupplier.ID))
        End Sub

    End Class

End Namespace
