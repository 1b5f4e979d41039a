Namespace Tormevo.Model

    ''' <summary>
    ''' Builds the process dashboards' groups from the batch groups the common data service keeps
    ''' (each with its system process and its logs): the overview holds one flow group per system
    ''' process, a flow group holds that process's batch groups.
    ''' </summary>
    Public Class BatchProcessGroupFactory

        Public Function GetBatchOverviewProcessGroup() As BatchProcessGroup
            Dim groups = DataServicesFactory.GetCommonDataservice().GetBatchProcessGroups()
            Return New BatchProcessGroup With {.Name = "Overview", .ProcessGroups = groups.
                Where(Function(g) g.SystemProcessID.HasValue).GroupBy(Function(g) g.SystemProcessID.Value).
                Select(Function(flow) FlowGroup(flow.Key, flow)).ToList()}
        End Function

        Public Function GetBatchFlowProcessGroup(SystemProcessID As Lookup.SystemProcesses) As BatchProcessGroup
            Return FlowGroup(SystemProcessID, DataServicesFactory.GetCommonDataservice().GetBatchProcessGroups().Where(Function(g) g.SystemProcessID.GetValueOrDefault() = SystemProcessID))
        End Function

        ''' <summary>The batch group with every log it ever wrote; an empty group when it never ran.</summary>
        Public Function GetAllLogsProcessGroup(BatchGroup As Lookup.BatchGroups) As BatchProcessGroup
            Return If(DataServicesFactory.GetCommonDataservice().GetBatchProcessGroups().FirstOrDefault(Function(g) g.BatchGroupID.GetValueOrDefault() = BatchGroup),
                      New BatchProcessGroup With {.BatchGroupID = BatchGroup, .BatchProcessLogs = New List(Of BatchProcessLog),
                                                                          .BatchProcessHistoryItems = New List(Of BatchProcessGroup.BatchProcessHistoryItem)})
        End Function

        ''' <summary>The latest log of each batch process.</summary>
        Public Shared Function GetOverviewBatchProcessLogs() As List(Of BatchProcessLog)
            Return DataServicesFactory.GetCommonDataservice().GetBatchProcessGroups().
                SelectMany(Function(g) If(g.BatchProcessLogs, New List(Of BatchProcessLog))).
                GroupBy(Function(l) l.BatchProcessID).Select(Function(p) p.OrderBy(Function(l) l.ProcessStartDateTime).Last()).ToList()
        End Function

        Private Shared Function FlowGroup(SystemProcessID As Integer, BatchGroups As IEnumerable(Of BatchProcessGroup)) As BatchProcessGroup
            Return New BatchProcessGroup With {.SystemProcessID = SystemProcessID, .ProcessGroups = BatchGroups.ToList()}
        End Function

    End Class

End Namespace
