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

    End Class

End Namespace
