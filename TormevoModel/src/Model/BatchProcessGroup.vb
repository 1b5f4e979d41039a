Namespace Tormevo.Model

    ''' <summary>
    ''' A group of batch processes run together, as the process dashboards show it.
    ''' </summary>
    Public Class BatchProcessGroup
        Inherits ModelBase

        ''' <summary>
        ''' One past run of the group, for the process history lists.
        ''' </summary>
        Public Class BatchProcessHistoryItem
        End Class

        Public Property BatchProcessHistoryItems As List(Of BatchProcessHistoryItem)
        Public Property BatchProcessLogs As List(Of BatchProcessLog)
        Public Property ExecutedOnSchedule As String
        Public Property FullDuration As Object
        Public Property IsCurrentlyRunning As Boolean
        Public Property IsSuccessful As Boolean
        Public Property Name As String

    End Class

End Namespace
