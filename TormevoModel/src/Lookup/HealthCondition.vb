Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Health Condition lookup value, as the view models read it.
    ''' </summary>
    Public Class HealthCondition
        Inherits LookupBase

        Public Property CommentThreadID As Integer?
        Public Property CommentTitle As String
    End Class
End Namespace
