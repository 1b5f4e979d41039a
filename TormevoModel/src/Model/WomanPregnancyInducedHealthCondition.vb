Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Pregnancy Induced Health Condition record, as the view models read it.
    ''' </summary>
    Public Class WomanPregnancyInducedHealthCondition
        Public Property HealthCondition As Lookup.HealthCondition
        Public Property CommentThreadID As Integer?
    End Class
End Namespace
