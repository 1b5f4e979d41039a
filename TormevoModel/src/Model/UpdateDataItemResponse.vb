Namespace Tormevo.Model

    ''' <summary>
    ''' The answer of the certification service's UpdateDataItem: whether the change was made, and
    ''' the messages the update screens add to their execution log.
    ''' </summary>
    Public Class UpdateDataItemResponse

        Public Property Success As Boolean
        Public Property Messages As New List(Of String)

    End Class

End Namespace
