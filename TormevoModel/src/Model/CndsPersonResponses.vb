Namespace Tormevo.Model

    ''' <summary>What the CNDS person registry answered to a merge of two persons: whether it succeeded, and its message.</summary>
    Public Class MergeCndsPersonResponse
        Public Property IsSuccess As Boolean
        Public Property Message As String
    End Class

    ''' <summary>What the CNDS person registry answered to a search: whether it succeeded, its message, and the persons that match.</summary>
    Public Class SearchCndsPersonResponse
        Public Property IsSuccess As Boolean
        Public Property Message As String
        Public Property MatchingPersons As New ObservableCollection(Of CndsPerson)
    End Class

End Namespace
