Namespace Tormevo.Model
    ''' <summary>
    ''' Wait List Criteria Node record, as the view models read it.
    ''' </summary>
    Public Class WaitListCriteriaNode
        Public Property Children As String
        Public Property PriorityLevel As Lookup.PriorityLevel
        Public Property ParticipationCount As Integer
    End Class
End Namespace
