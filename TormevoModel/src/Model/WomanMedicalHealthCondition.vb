Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Medical Health Condition record, as the view models read it.
    ''' </summary>
    Public Class WomanMedicalHealthCondition
        Public Property HealthCondition As Lookup.HealthCondition
        Public Property CommentThreadID As Integer?
    End Class
End Namespace
