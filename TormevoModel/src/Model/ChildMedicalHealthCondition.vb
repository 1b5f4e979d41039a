Namespace Tormevo.Model
    ''' <summary>
    ''' A medical condition of a child recorded with the pregnancy outcome.
    ''' </summary>
    Public Class ChildMedicalHealthCondition
        Public Property HealthCondition As Lookup.HealthCondition
        Public Property CommentThreadID As Integer?
    End Class
End Namespace
